DELIMITER $$

CREATE OR REPLACE PROCEDURE AddPropertyDefinitionSource(IN p_SourceId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  INSERT INTO PropertyDefinitionSource (SourceId, Name) VALUES (p_SourceId, p_Name) ON DUPLICATE KEY UPDATE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE kv_EmitPropertyDefs(IN p_CalculateUsage TINYINT(1))
BEGIN
  IF p_CalculateUsage = 1 THEN
    UPDATE tmp_pd t SET t.UsageCount = (SELECT COUNT(*) FROM Property p WHERE p.PropertyDefId = t.PropertyDefId)
                                     + (SELECT COUNT(*) FROM BigProperty b WHERE b.PropertyDefId = t.PropertyDefId);
  END IF;
  UPDATE tmp_pd t SET t.GroupId = (SELECT MIN(l.PropertyGroupID) FROM PropertyGroupLink l WHERE l.PropertyDefID = t.PropertyDefId);
  -- In the order of the PropertyDefinition constructor that BuildPropertyDef hands the columns to.
  SELECT d.PropertyDefId, d.EntityClassId, d.SourceId, IFNULL(d.PropertyId, '') AS PropertyId, d.PropertySetId,
         d.FriendlyName, d.SystemName, d.DataType, d.Active, '' AS Extension, t.UsageCount
    FROM tmp_pd t JOIN PropertyDef d ON d.PropertyDefId = t.PropertyDefId
   ORDER BY d.PropertyDefId;
  SELECT a.PropertyDefId AS PropertyDefID, a.AttrKind, a.AttrVal, a.AttrValId
    FROM tmp_pd t JOIN PropertyDefAttr a ON a.PropertyDefId = t.PropertyDefId
   ORDER BY a.PropertyDefAttrId;
  DROP TEMPORARY TABLE IF EXISTS tmp_pd;
END$$

CREATE OR REPLACE PROCEDURE kv_NewPropertyDefSet()
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_pd;
  CREATE TEMPORARY TABLE tmp_pd (PropertyDefId BIGINT NOT NULL PRIMARY KEY, GroupId BIGINT NULL, UsageCount INT NOT NULL DEFAULT 0);
END$$

CREATE OR REPLACE PROCEDURE AddPropertyDef(IN p_EntityClassId BIGINT, IN p_SourceId BIGINT, IN p_PropertyId VARCHAR(255),
  IN p_PropertySetId VARCHAR(36), IN p_FriendlyName VARCHAR(255), IN p_SystemName VARCHAR(255), IN p_DataType VARCHAR(64))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO PropertyDef (EntityClassId, SourceId, PropertyId, PropertySetId, FriendlyName, SystemName, DataType)
  VALUES (p_EntityClassId, p_SourceId, p_PropertyId, p_PropertySetId, p_FriendlyName, IFNULL(p_SystemName, p_FriendlyName), p_DataType);
  SET v_id = PREVIOUS VALUE FOR PropertyIdSeq;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE AddPropertyDefIntrinsic(IN p_PropertyDefId BIGINT, IN p_EntityClassId BIGINT, IN p_PropertyId BIGINT,
  IN p_PropertySetId VARCHAR(36), IN p_FriendlyName VARCHAR(255), IN p_SystemName VARCHAR(255), IN p_DataType VARCHAR(64))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO PropertyDef (PropertyDefId, EntityClassId, SourceId, PropertyId, PropertySetId, FriendlyName, SystemName, DataType, Intrinsic)
  VALUES (p_PropertyDefId, p_EntityClassId, 1, p_PropertyId, p_PropertySetId, p_FriendlyName, IFNULL(p_SystemName, p_FriendlyName), p_DataType, 1)
    ON DUPLICATE KEY UPDATE EntityClassId = p_EntityClassId, PropertyId = p_PropertyId, PropertySetId = p_PropertySetId,
       FriendlyName = p_FriendlyName, SystemName = IFNULL(p_SystemName, p_FriendlyName), DataType = p_DataType, Intrinsic = 1;
  SET v_id = p_PropertyDefId;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE migrate_AddPropertyDefIntrinsic(IN p_EntityClassId BIGINT, IN p_PropertyDefId BIGINT, IN p_PropertyId BIGINT,
  IN p_PropertySetId VARCHAR(36), IN p_FriendlyName VARCHAR(255), IN p_ColumnName VARCHAR(255), IN p_DataType VARCHAR(64))
BEGIN
  INSERT INTO PropertyDef (PropertyDefId, EntityClassId, SourceId, PropertyId, PropertySetId, FriendlyName, SystemName, DataType, Intrinsic)
  VALUES (p_PropertyDefId, p_EntityClassId, 1, p_PropertyId, p_PropertySetId, p_FriendlyName, p_ColumnName, p_DataType, 1)
    ON DUPLICATE KEY UPDATE FriendlyName = p_FriendlyName, SystemName = p_ColumnName, DataType = p_DataType, Intrinsic = 1;
END$$

CREATE OR REPLACE PROCEDURE migrate_GetFilesWithoutFileSize()
BEGIN
  SELECT i.MasterId, f.FileIterationId, i.IterationNumber, f.FileName
    FROM FileIteration f JOIN Iteration i ON i.IterationId = f.FileIterationId
   WHERE f.FileSize IS NULL OR f.FileSize = 0;
END$$

CREATE OR REPLACE PROCEDURE migrate_UpdateFileSize(IN p_VersionId BIGINT, IN p_FileSize BIGINT)
BEGIN
  UPDATE FileIteration SET FileSize = p_FileSize WHERE FileIterationId = p_VersionId;
END$$

CREATE OR REPLACE PROCEDURE AddorUpdateCustomPropertyDef(IN p_EntityClassId BIGINT, IN p_Name VARCHAR(255), IN p_DataType VARCHAR(64),
  IN p_Active TINYINT(1), IN p_UpdateId BIGINT, OUT p_RETURN_VALUE INT)
BEGIN
  DECLARE v_id BIGINT;
  IF p_Name IS NULL OR p_DataType IS NULL OR p_EntityClassId IS NULL THEN
    SET p_RETURN_VALUE = 1;
    SELECT NULL;
  ELSEIF EXISTS (SELECT 1 FROM PropertyDef WHERE Intrinsic = 1 AND EntityClassId = p_EntityClassId
                   AND (FriendlyName = p_Name OR SystemName = p_Name)) THEN
    SET p_RETURN_VALUE = 3;
    SELECT NULL;
  ELSEIF EXISTS (SELECT 1 FROM PropertyDef WHERE EntityClassId = p_EntityClassId AND FriendlyName = p_Name
                   AND (p_UpdateId IS NULL OR PropertyDefId <> p_UpdateId)) THEN
    SET p_RETURN_VALUE = 2;
    SELECT NULL;
  ELSEIF p_UpdateId IS NULL THEN
    INSERT INTO PropertyDef (EntityClassId, SourceId, FriendlyName, SystemName, DataType, Active)
    VALUES (p_EntityClassId, 3, p_Name, p_Name, p_DataType, p_Active);
    SET v_id = PREVIOUS VALUE FOR PropertyIdSeq;
    SET p_RETURN_VALUE = 0;
    SELECT v_id;
  ELSE
    UPDATE PropertyDef SET FriendlyName = p_Name, DataType = p_DataType, Active = p_Active
     WHERE PropertyDefId = p_UpdateId AND SourceId = 3;
    SET v_id = (SELECT PropertyDefId FROM PropertyDef WHERE PropertyDefId = p_UpdateId AND SourceId = 3);
    SET p_RETURN_VALUE = 0;
    SELECT v_id;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE DeleteCustomPropertyDef(IN p_PropertyDefId BIGINT)
BEGIN
  DELETE FROM Property WHERE PropertyDefId = p_PropertyDefId;
  DELETE FROM BigProperty WHERE PropertyDefId = p_PropertyDefId;
  DELETE FROM PropertyDefAttr WHERE PropertyDefId = p_PropertyDefId;
  DELETE FROM PropertyGroupLink WHERE PropertyDefID = p_PropertyDefId;
  DELETE v FROM PropConstraintViolation v JOIN PropConstraint c ON c.PropConstraintId = v.PropConstraintId
   WHERE c.PropertyDefId = p_PropertyDefId;
  DELETE FROM PropConstraint WHERE PropertyDefId = p_PropertyDefId;
  DELETE FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId AND SourceId = 3;
END$$

CREATE OR REPLACE PROCEDURE AddPropertyDefAttribute(IN p_PropertyDefId BIGINT, IN p_AttrKind INT, IN p_AttrVal VARCHAR(4000), IN p_AttrValId BIGINT)
BEGIN
  DECLARE v_type VARCHAR(64);
  SET v_type = (SELECT LOWER(DataType) FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId);
  INSERT INTO PropertyDefAttr (PropertyDefId, AttrKind, AttrVal, AttrValId)
  VALUES (p_PropertyDefId, p_AttrKind,
          IF(v_type = 'bit' AND p_AttrVal IS NOT NULL, IF(p_AttrVal IN ('1', 'true', 'True', 'TRUE'), 'True', 'False'), p_AttrVal),
          p_AttrValId);
END$$

CREATE OR REPLACE PROCEDURE DeletePropertyDefAttr(IN p_PropertyDefId BIGINT, IN p_AttrKind INT, IN p_AttrVal VARCHAR(4000))
BEGIN
  DELETE FROM PropertyDefAttr
   WHERE PropertyDefId = p_PropertyDefId AND AttrKind = p_AttrKind
     AND (p_AttrVal IS NULL OR AttrVal = p_AttrVal
          OR (AttrVal IN ('True', 'False') AND AttrVal = IF(p_AttrVal IN ('1', 'true', 'True', 'TRUE'), 'True', 'False')));
END$$

CREATE OR REPLACE PROCEDURE ActivatePropertyDef(IN p_PropertyDefId BIGINT, IN p_Active TINYINT(1))
BEGIN
  UPDATE PropertyDef SET Active = p_Active WHERE PropertyDefId = p_PropertyDefId;
END$$

CREATE OR REPLACE PROCEDURE GetPropertyDef(IN p_PropertyDefId BIGINT)
BEGIN
  CALL kv_NewPropertyDefSet();
  INSERT INTO tmp_pd (PropertyDefId) SELECT PropertyDefId FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId;
  CALL kv_EmitPropertyDefs(1);
END$$

CREATE OR REPLACE PROCEDURE FindPropertyDef(IN p_PropertySetId VARCHAR(36), IN p_PropertyId VARCHAR(255), IN p_DataType VARCHAR(64),
  IN p_EntityClassId BIGINT, OUT p_RETURN_VALUE INT)
BEGIN
  CALL kv_NewPropertyDefSet();
  INSERT INTO tmp_pd (PropertyDefId)
    SELECT MIN(PropertyDefId) FROM PropertyDef
     WHERE PropertySetId = p_PropertySetId AND PropertyId = p_PropertyId
       AND (p_DataType IS NULL OR DataType = p_DataType) AND (p_EntityClassId IS NULL OR EntityClassId = p_EntityClassId)
    HAVING MIN(PropertyDefId) IS NOT NULL;
  SET p_RETURN_VALUE = IF(EXISTS (SELECT 1 FROM tmp_pd), 0, 1);
  CALL kv_EmitPropertyDefs(1);
END$$

CREATE OR REPLACE PROCEDURE GetPropertyDefs(IN p_EntityClassId BIGINT, IN p_SourceId BIGINT, IN p_IncludeInactive TINYINT(1),
  IN p_IncludeGroups TINYINT(1), IN p_CalculateUsage TINYINT(1))
BEGIN
  CALL kv_NewPropertyDefSet();
  INSERT INTO tmp_pd (PropertyDefId)
    SELECT PropertyDefId FROM PropertyDef
     WHERE (p_EntityClassId IS NULL OR EntityClassId = p_EntityClassId)
       AND (p_SourceId IS NULL OR SourceId = p_SourceId)
       AND (p_IncludeInactive = 1 OR Active = 1)
       AND (p_IncludeGroups = 1 OR SourceId <> 4 OR p_SourceId = 4);
  CALL kv_EmitPropertyDefs(p_CalculateUsage);
END$$

CREATE OR REPLACE PROCEDURE SetPropertyDefDisplayName(IN p_PropertyDefId BIGINT, IN p_DisplayName VARCHAR(255), OUT p_RETURN_VALUE INT)
BEGIN
  CALL kv_NewPropertyDefSet();
  IF EXISTS (SELECT 1 FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId) THEN
    UPDATE PropertyDef SET FriendlyName = p_DisplayName WHERE PropertyDefId = p_PropertyDefId;
    INSERT INTO tmp_pd (PropertyDefId) VALUES (p_PropertyDefId);
    SET p_RETURN_VALUE = 0;
  ELSE
    SET p_RETURN_VALUE = 1;
  END IF;
  CALL kv_EmitPropertyDefs(1);
END$$

CREATE OR REPLACE PROCEDURE AddorUpdatePropertyGroup(IN p_DisplayName VARCHAR(255), IN p_SystemName VARCHAR(255), IN p_Active TINYINT(1),
  IN p_PropertyDefIds TEXT, IN p_UpdateGroupId BIGINT, OUT p_RETURN_VALUE INT)
BEGIN
  DECLARE v_id BIGINT;
  DECLARE v_count INT;
  DECLARE v_found INT;
  SET p_RETURN_VALUE = 0;
  SET v_count = IF(IFNULL(p_PropertyDefIds, '') = '', 0, LENGTH(p_PropertyDefIds) - LENGTH(REPLACE(p_PropertyDefIds, ',', '')) + 1);
  SET v_found = (SELECT COUNT(*) FROM PropertyDef WHERE FIND_IN_SET(PropertyDefId, IFNULL(p_PropertyDefIds, '')) > 0);
  IF p_UpdateGroupId IS NOT NULL AND NOT EXISTS (SELECT 1 FROM PropertyGroup WHERE PropertyGroupId = p_UpdateGroupId) THEN
    SET p_RETURN_VALUE = 3;
  ELSEIF EXISTS (SELECT 1 FROM PropertyGroup WHERE (DisplayName = p_DisplayName OR SystemName = p_SystemName)
                   AND (p_UpdateGroupId IS NULL OR PropertyGroupId <> p_UpdateGroupId)) THEN
    SET p_RETURN_VALUE = 1;
  ELSEIF v_found <> v_count THEN
    SET p_RETURN_VALUE = 4;
  ELSEIF (SELECT COUNT(DISTINCT DataType) FROM PropertyDef WHERE FIND_IN_SET(PropertyDefId, IFNULL(p_PropertyDefIds, '')) > 0) > 1 THEN
    SET p_RETURN_VALUE = 2;
  END IF;
  IF p_RETURN_VALUE = 0 THEN
    IF p_UpdateGroupId IS NULL THEN
      INSERT INTO PropertyGroup (DisplayName, SystemName, Active) VALUES (p_DisplayName, IFNULL(p_SystemName, p_DisplayName), p_Active);
      SET v_id = PREVIOUS VALUE FOR PropertyIdSeq;
    ELSE
      SET v_id = p_UpdateGroupId;
      UPDATE PropertyGroup SET DisplayName = p_DisplayName, SystemName = IFNULL(p_SystemName, SystemName), Active = p_Active
       WHERE PropertyGroupId = v_id;
      DELETE FROM PropertyGroupLink WHERE PropertyGroupID = v_id;
    END IF;
    INSERT INTO PropertyGroupLink (PropertyGroupID, PropertyDefID, Priority)
      SELECT v_id, PropertyDefId, FIND_IN_SET(PropertyDefId, p_PropertyDefIds) FROM PropertyDef
       WHERE FIND_IN_SET(PropertyDefId, IFNULL(p_PropertyDefIds, '')) > 0;
  END IF;
  SELECT PropertyGroupId, DisplayName, SystemName, Active FROM PropertyGroup WHERE PropertyGroupId = v_id;
  CALL kv_NewPropertyDefSet();
  INSERT INTO tmp_pd (PropertyDefId) SELECT PropertyDefID FROM PropertyGroupLink WHERE PropertyGroupID = v_id;
  CALL kv_EmitPropertyDefs(1);
END$$

CREATE OR REPLACE PROCEDURE DeletePropertyGroup(IN p_PropertyGroupId BIGINT, OUT p_RETURN_VALUE INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM PropertyGroup WHERE PropertyGroupId = p_PropertyGroupId) THEN
    SET p_RETURN_VALUE = 1;
  ELSE
    DELETE FROM PropertyGroupLink WHERE PropertyGroupID = p_PropertyGroupId;
    DELETE FROM PropertyGroup WHERE PropertyGroupId = p_PropertyGroupId;
    SET p_RETURN_VALUE = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE GetAllPropertyGroups()
BEGIN
  SELECT PropertyGroupId, DisplayName, SystemName, Active FROM PropertyGroup ORDER BY DisplayName;
END$$

CREATE OR REPLACE PROCEDURE GetPropertyDefByGroup(IN p_GroupId BIGINT, IN p_EntityClassId BIGINT, IN p_CalculateUsage TINYINT(1))
BEGIN
  CALL kv_NewPropertyDefSet();
  INSERT IGNORE INTO tmp_pd (PropertyDefId)
    SELECT d.PropertyDefId FROM PropertyDef d LEFT JOIN PropertyGroupLink l ON l.PropertyDefID = d.PropertyDefId
     WHERE (p_GroupId IS NULL AND l.PropertyDefID IS NULL OR l.PropertyGroupID = p_GroupId)
       AND (p_EntityClassId IS NULL OR d.EntityClassId = p_EntityClassId);
  CALL kv_EmitPropertyDefs(p_CalculateUsage);
END$$

CREATE OR REPLACE PROCEDURE GetPropertyGroupsWithDefinitions(IN p_EntityClassId BIGINT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_pgd;
  CREATE TEMPORARY TABLE tmp_pgd (GroupId BIGINT, PropertyDefId BIGINT, TypeId INT, DefGuid CHAR(36), Name VARCHAR(255),
    CurOptions VARCHAR(255), RangeText VARCHAR(255), UnitOfMeasure VARCHAR(255), Exposed TINYINT(1), SourceId BIGINT, MajorVersionTypeId BIGINT);
  INSERT INTO tmp_pgd
    SELECT l.PropertyGroupID, d.PropertyDefId, 0, IFNULL(d.PropertySetId, '00000000-0000-0000-0000-000000000000'), d.FriendlyName,
           '', '', '', d.Active, d.SourceId, d.EntityClassId
      FROM PropertyGroupLink l JOIN PropertyDef d ON d.PropertyDefId = l.PropertyDefID
     WHERE p_EntityClassId IS NULL OR d.EntityClassId = p_EntityClassId
     ORDER BY l.PropertyGroupID, l.Priority;
  SELECT * FROM tmp_pgd;
  DROP TEMPORARY TABLE tmp_pgd;
END$$

CREATE OR REPLACE PROCEDURE AddProperty(IN p_EntityId BIGINT, IN p_PropertyDefId BIGINT, IN p_Value VARCHAR(4000), OUT p_RETURN_VALUE INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Entity WHERE EntityId = p_EntityId) THEN
    SET p_RETURN_VALUE = 1;
  ELSEIF NOT EXISTS (SELECT 1 FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId) THEN
    SET p_RETURN_VALUE = 3;
  ELSEIF EXISTS (SELECT 1 FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId AND Intrinsic = 1) THEN
    SET p_RETURN_VALUE = 2;
  ELSE
    IF p_Value IS NULL THEN
      DELETE FROM Property WHERE EntityId = p_EntityId AND PropertyDefId = p_PropertyDefId;
    ELSE
      INSERT INTO Property (EntityId, PropertyDefId, Value) VALUES (p_EntityId, p_PropertyDefId, p_Value)
        ON DUPLICATE KEY UPDATE Value = p_Value;
    END IF;
    SET p_RETURN_VALUE = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE AddBigProperty(IN p_EntityId BIGINT, IN p_PropertyDefId BIGINT, IN p_Image LONGBLOB, IN p_Text LONGTEXT,
  IN p_Compressed TINYINT(1), OUT p_RETURN_VALUE INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Entity WHERE EntityId = p_EntityId) THEN
    SET p_RETURN_VALUE = 1;
  ELSEIF NOT EXISTS (SELECT 1 FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId) THEN
    SET p_RETURN_VALUE = 3;
  ELSEIF EXISTS (SELECT 1 FROM PropertyDef WHERE PropertyDefId = p_PropertyDefId AND Intrinsic = 1) THEN
    SET p_RETURN_VALUE = 2;
  ELSE
    IF p_Image IS NULL AND p_Text IS NULL THEN
      DELETE FROM BigProperty WHERE EntityId = p_EntityId AND PropertyDefId = p_PropertyDefId;
    ELSE
      INSERT INTO BigProperty (EntityId, PropertyDefId, TextProp, ImageProp, ImageCompressed)
      VALUES (p_EntityId, p_PropertyDefId, p_Text, p_Image, IFNULL(p_Compressed, 0))
        ON DUPLICATE KEY UPDATE TextProp = p_Text, ImageProp = p_Image, ImageCompressed = IFNULL(p_Compressed, 0);
    END IF;
    SET p_RETURN_VALUE = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE CopyProperties(IN p_FromEntityId BIGINT, IN p_ToEntityId BIGINT, OUT p_RETURN_VALUE INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Entity WHERE EntityId = p_ToEntityId) THEN
    SET p_RETURN_VALUE = 1;
  ELSE
    INSERT INTO Property (EntityId, PropertyDefId, Value)
      SELECT p_ToEntityId, PropertyDefId, Value FROM Property WHERE EntityId = p_FromEntityId
      ON DUPLICATE KEY UPDATE Value = VALUES(Value);
    INSERT INTO BigProperty (EntityId, PropertyDefId, TextProp, ImageProp, ImageCompressed)
      SELECT p_ToEntityId, PropertyDefId, TextProp, ImageProp, ImageCompressed FROM BigProperty WHERE EntityId = p_FromEntityId
      ON DUPLICATE KEY UPDATE TextProp = VALUES(TextProp), ImageProp = VALUES(ImageProp), ImageCompressed = VALUES(ImageCompressed);
    SET p_RETURN_VALUE = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE DeleteProperties(IN p_EntityId BIGINT, IN p_PropertyDefIds TEXT)
BEGIN
  DELETE FROM Property WHERE EntityId = p_EntityId AND (p_PropertyDefIds IS NULL OR FIND_IN_SET(PropertyDefId, p_PropertyDefIds) > 0);
  DELETE FROM BigProperty WHERE EntityId = p_EntityId AND (p_PropertyDefIds IS NULL OR FIND_IN_SET(PropertyDefId, p_PropertyDefIds) > 0);
END$$

CREATE OR REPLACE PROCEDURE AddPropConstraint(IN p_PropertyDefId BIGINT, IN p_EntityTypeId BIGINT, IN p_ConstraintType BIGINT, IN p_Expression VARCHAR(4000))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO PropConstraint (PropertyDefId, EntityTypeId, PropConstraintDefId, Expression)
  VALUES (p_PropertyDefId, p_EntityTypeId, p_ConstraintType, p_Expression);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE AddPropConstraintDef(IN p_Id BIGINT, IN p_Name VARCHAR(255))
BEGIN
  INSERT INTO PropConstraintDef (PropConstraintDefId, Name) VALUES (p_Id, p_Name) ON DUPLICATE KEY UPDATE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE AddPropConstraintDefAttrKind(IN p_Id BIGINT, IN p_Name VARCHAR(255))
BEGIN
  INSERT INTO PropConstraintDefAttrKind (AttrKindId, Name) VALUES (p_Id, p_Name) ON DUPLICATE KEY UPDATE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE AddPropConstraintDefAttr(IN p_DefId BIGINT, IN p_AttrKindId BIGINT, IN p_AttrValue VARCHAR(4000))
BEGIN
  INSERT INTO PropConstraintDefAttr (PropConstraintDefId, AttrKindId, AttrValue) VALUES (p_DefId, p_AttrKindId, p_AttrValue)
    ON DUPLICATE KEY UPDATE AttrValue = p_AttrValue;
END$$

CREATE OR REPLACE PROCEDURE AddPropConstraintViolations(IN p_MasterIds TEXT, IN p_PropConstraintIds TEXT)
BEGIN
  DECLARE v_i INT DEFAULT 1;
  DECLARE v_n INT;
  SET v_n = IF(IFNULL(p_MasterIds, '') = '', 0, LENGTH(p_MasterIds) - LENGTH(REPLACE(p_MasterIds, ',', '')) + 1);
  WHILE v_i <= v_n DO
    INSERT IGNORE INTO PropConstraintViolation (MasterId, PropConstraintId)
    VALUES (CAST(SUBSTRING_INDEX(SUBSTRING_INDEX(p_MasterIds, ',', v_i), ',', -1) AS SIGNED),
            CAST(SUBSTRING_INDEX(SUBSTRING_INDEX(p_PropConstraintIds, ',', v_i), ',', -1) AS SIGNED));
    SET v_i = v_i + 1;
  END WHILE;
END$$

CREATE OR REPLACE PROCEDURE DeletePropConstraint(IN p_PropConstraintId BIGINT)
BEGIN
  DELETE FROM PropConstraintViolation WHERE PropConstraintId = p_PropConstraintId;
  DELETE FROM PropConstraint WHERE PropConstraintId = p_PropConstraintId;
END$$

CREATE OR REPLACE PROCEDURE DeletePropConstraintViolations(IN p_MasterIds TEXT)
BEGIN
  DELETE FROM PropConstraintViolation WHERE FIND_IN_SET(MasterId, IFNULL(p_MasterIds, '')) > 0;
END$$

CREATE OR REPLACE PROCEDURE DeletePropConstraintViolationsByPropConstraintId(IN p_PropConstraintIds TEXT)
BEGIN
  DELETE FROM PropConstraintViolation WHERE FIND_IN_SET(PropConstraintId, IFNULL(p_PropConstraintIds, '')) > 0;
END$$

CREATE OR REPLACE PROCEDURE GetPropConstraintViolations(IN p_MasterIds TEXT)
BEGIN
  SELECT MasterId, PropConstraintId FROM PropConstraintViolation WHERE FIND_IN_SET(MasterId, IFNULL(p_MasterIds, '')) > 0;
END$$

CREATE OR REPLACE PROCEDURE GetAllPropConstraints()
BEGIN
  SELECT PropConstraintId, PropertyDefId, IFNULL(EntityTypeId, -1), PropConstraintDefId, Expression FROM PropConstraint ORDER BY PropConstraintId;
END$$

CREATE OR REPLACE PROCEDURE GetDefaultPropConstraints()
BEGIN
  SELECT PropConstraintId, PropertyDefId, IFNULL(EntityTypeId, -1), PropConstraintDefId, Expression FROM PropConstraint
   WHERE EntityTypeId IS NULL ORDER BY PropConstraintId;
END$$

CREATE OR REPLACE PROCEDURE GetEffectivePropConstraintsByTypeId(IN p_EntityTypeId BIGINT)
BEGIN
  SELECT c.PropConstraintId, c.PropertyDefId, IFNULL(c.EntityTypeId, -1), c.PropConstraintDefId, c.Expression
    FROM PropConstraint c
   WHERE c.EntityTypeId = p_EntityTypeId
      OR (c.EntityTypeId IS NULL AND NOT EXISTS (SELECT 1 FROM PropConstraint o WHERE o.EntityTypeId = p_EntityTypeId
                                                   AND o.PropertyDefId = c.PropertyDefId AND o.PropConstraintDefId = c.PropConstraintDefId))
   ORDER BY c.PropConstraintId;
END$$

CREATE OR REPLACE PROCEDURE UpdatePropConstraint(IN p_PropConstraintId BIGINT, IN p_Expression VARCHAR(4000))
BEGIN
  UPDATE PropConstraint SET Expression = p_Expression WHERE PropConstraintId = p_PropConstraintId;
  SELECT PropConstraintId, PropertyDefId, IFNULL(EntityTypeId, -1), PropConstraintDefId, Expression
    FROM PropConstraint WHERE PropConstraintId = p_PropConstraintId;
END$$

CREATE OR REPLACE PROCEDURE AddEntityType(IN p_Name VARCHAR(255), IN p_RequiredBySystem TINYINT(1), IN p_EntityClassId BIGINT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO EntityType (Name, RequiredBySystem, EntityClassId) VALUES (p_Name, p_RequiredBySystem, p_EntityClassId);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE GetAllEntityTypes()
BEGIN
  SELECT EntityTypeId, Name, RequiredBySystem, EntityClassId FROM EntityType ORDER BY EntityTypeId;
END$$

CREATE OR REPLACE PROCEDURE GetEntityTypeById(IN p_EntityTypeId BIGINT)
BEGIN
  SELECT EntityTypeId, Name, RequiredBySystem, EntityClassId FROM EntityType WHERE EntityTypeId = p_EntityTypeId;
END$$

CREATE OR REPLACE PROCEDURE UpdateEntityType(IN p_EntityTypeId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  UPDATE EntityType SET Name = p_Name WHERE EntityTypeId = p_EntityTypeId;
  SELECT EntityTypeId FROM EntityType WHERE 1 = 0;
END$$

CREATE OR REPLACE PROCEDURE DeleteEntityType(IN p_EntityTypeId BIGINT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_et;
  CREATE TEMPORARY TABLE tmp_et (IterationId BIGINT NOT NULL PRIMARY KEY);
  INSERT IGNORE INTO tmp_et
    SELECT m.TipIterationId FROM Master m JOIN Entity e ON e.EntityId = m.MasterId
     WHERE e.EntityTypeId = p_EntityTypeId AND m.TipIterationId IS NOT NULL;
  IF NOT EXISTS (SELECT 1 FROM tmp_et) THEN
    DELETE v FROM PropConstraintViolation v JOIN PropConstraint c ON c.PropConstraintId = v.PropConstraintId
     WHERE c.EntityTypeId = p_EntityTypeId;
    DELETE FROM PropConstraint WHERE EntityTypeId = p_EntityTypeId;
    DELETE FROM EntityType WHERE EntityTypeId = p_EntityTypeId;
  END IF;
  SELECT IterationId FROM tmp_et;
  DROP TEMPORARY TABLE tmp_et;
END$$

CREATE OR REPLACE PROCEDURE GetAllTipIterationsByEntityTypeId(IN p_EntityTypeId BIGINT)
BEGIN
  SELECT i.IterationId, i.MasterId, i.IterationNumber, IFNULL(i.Comment, ''), ie.CreateDate, ie.CreateUserId,
         IFNULL(u.UserGroupName, ''), (m.TipIterationId = i.IterationId) AS IsCurrent
    FROM Master m JOIN Entity e ON e.EntityId = m.MasterId
    JOIN Iteration i ON i.IterationId = m.TipIterationId
    JOIN Entity ie ON ie.EntityId = i.IterationId
    LEFT JOIN v_User u ON u.UserGroupID = ie.CreateUserId
   WHERE IFNULL(e.EntityTypeId, -1) = p_EntityTypeId;
END$$

CREATE OR REPLACE PROCEDURE GetEntityTypeIdsWherePropertyConstraintIsEffective(IN p_PropConstraintId BIGINT)
BEGIN
  SELECT t.EntityTypeId FROM PropConstraint c
    JOIN PropertyDef d ON d.PropertyDefId = c.PropertyDefId
    JOIN EntityType t ON (c.EntityTypeId IS NOT NULL AND t.EntityTypeId = c.EntityTypeId)
                      OR (c.EntityTypeId IS NULL AND t.EntityClassId = d.EntityClassId
                          AND NOT EXISTS (SELECT 1 FROM PropConstraint o WHERE o.EntityTypeId = t.EntityTypeId
                                            AND o.PropertyDefId = c.PropertyDefId AND o.PropConstraintDefId = c.PropConstraintDefId))
   WHERE c.PropConstraintId = p_PropConstraintId
  UNION SELECT -1 FROM PropConstraint WHERE PropConstraintId = p_PropConstraintId AND EntityTypeId IS NULL;
END$$

CREATE OR REPLACE PROCEDURE AddRelationshipType(IN p_Id BIGINT, IN p_Name VARCHAR(255))
BEGIN
  INSERT INTO RelationshipType (RelationshipTypeId, Name) VALUES (p_Id, p_Name) ON DUPLICATE KEY UPDATE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE AddRelationshipClass(IN p_Name VARCHAR(255), IN p_TypeId BIGINT, IN p_ParentEntityClassId BIGINT,
  IN p_ChildEntityClassId BIGINT, IN p_View VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  SET v_id = (SELECT MIN(RelationshipClassId) FROM RelationshipClass WHERE Name = p_Name);
  IF v_id IS NULL THEN
    INSERT INTO RelationshipClass (Name, RelationshipTypeId, ParentEntityClassId, ChildEntityClassId, RelationshipView)
    VALUES (p_Name, p_TypeId, p_ParentEntityClassId, p_ChildEntityClassId, p_View);
    SET v_id = LAST_INSERT_ID();
  ELSE
    UPDATE RelationshipClass SET RelationshipTypeId = p_TypeId, ParentEntityClassId = p_ParentEntityClassId,
           ChildEntityClassId = p_ChildEntityClassId, RelationshipView = p_View WHERE RelationshipClassId = v_id;
  END IF;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE GetRelationshipClass(IN p_TypeId BIGINT, IN p_ParentEntityClassId BIGINT, IN p_ChildEntityClassId BIGINT)
BEGIN
  SELECT RelationshipClassId, Name, RelationshipTypeId, ParentEntityClassId, ChildEntityClassId, RelationshipView
    FROM RelationshipClass
   WHERE (p_TypeId IS NULL OR RelationshipTypeId = p_TypeId)
     AND (p_ParentEntityClassId IS NULL OR ParentEntityClassId = p_ParentEntityClassId)
     AND (p_ChildEntityClassId IS NULL OR ChildEntityClassId = p_ChildEntityClassId)
   ORDER BY RelationshipClassId;
END$$

CREATE OR REPLACE PROCEDURE AddQueryKnowledge(IN p_JoinTable VARCHAR(4000), IN p_JoinColumn VARCHAR(255), IN p_SourceTableId BIGINT, IN p_SourceColumn VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  -- a table already known with the same join (core and product both register Entity/Iteration/Master) keeps its id
  SELECT MIN(QueryKnowledgeId) INTO v_id FROM QueryKnowledge
   WHERE JoinTable = p_JoinTable AND JoinColumn <=> p_JoinColumn AND SourceTableId <=> p_SourceTableId AND SourceColumn <=> p_SourceColumn;
  IF v_id IS NULL THEN
    INSERT INTO QueryKnowledge (JoinTable, JoinTableAlias, JoinColumn, SourceTableId, SourceColumn)
    VALUES (p_JoinTable, '', p_JoinColumn, p_SourceTableId, p_SourceColumn);
    SET v_id = LAST_INSERT_ID();
    UPDATE QueryKnowledge SET JoinTableAlias = CONCAT('a', v_id) WHERE QueryKnowledgeId = v_id;
  END IF;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE GetAllQueryKnowledge()
BEGIN
  SELECT q.QueryKnowledgeId, q.JoinTable, q.JoinTableAlias, q.JoinColumn, q.SourceTableId, s.JoinTableAlias AS SourceTableAlias, q.SourceColumn
    FROM QueryKnowledge q LEFT JOIN QueryKnowledge s ON s.QueryKnowledgeId = q.SourceTableId
   ORDER BY q.QueryKnowledgeId;
END$$

CREATE OR REPLACE PROCEDURE AddIntrinsicPropertyMap(IN p_PropertyDefId BIGINT, IN p_QueryKnowledgeId BIGINT, IN p_PropertyColumn VARCHAR(255))
BEGIN
  INSERT INTO IntrinsicPropertyMap (PropertyDefId, QueryKnowledgeId, PropertyColumn) VALUES (p_PropertyDefId, p_QueryKnowledgeId, p_PropertyColumn)
    ON DUPLICATE KEY UPDATE QueryKnowledgeId = p_QueryKnowledgeId, PropertyColumn = p_PropertyColumn;
END$$

CREATE OR REPLACE PROCEDURE GetIntrinsicPropertyMap()
BEGIN
  SELECT m.PropertyDefId AS PropertyDefID, d.EntityClassId, d.SourceId, d.DataType, m.QueryKnowledgeId, m.PropertyColumn
    FROM IntrinsicPropertyMap m JOIN PropertyDef d ON d.PropertyDefId = m.PropertyDefId
   ORDER BY m.PropertyDefId;
END$$

CREATE OR REPLACE PROCEDURE AddSearchableEntityClass(IN p_EntityClassId BIGINT, IN p_FilterId BIGINT, IN p_LatestFilterId BIGINT)
BEGIN
  INSERT INTO SearchableEntityClass (EntityClassId, FilterId, LatestFilterId) VALUES (p_EntityClassId, p_FilterId, p_LatestFilterId)
    ON DUPLICATE KEY UPDATE FilterId = p_FilterId, LatestFilterId = p_LatestFilterId;
END$$

CREATE OR REPLACE PROCEDURE GetSearchableEntityClass(IN p_EntityClassId BIGINT)
BEGIN
  SELECT FilterId, LatestFilterId FROM SearchableEntityClass WHERE EntityClassId = p_EntityClassId;
END$$

CREATE OR REPLACE PROCEDURE AddResourceChangeLogRecord(IN p_Operation CHAR(1), IN p_ResourceId BIGINT, IN p_VersionId BIGINT,
  IN p_Version INT, IN p_Extension VARCHAR(255), IN p_ChangeTime DATETIME)
BEGIN
  INSERT INTO ResourceChangeLog (Operation, ResourceId, VersionId, Version, Extension, ChangeTime)
  VALUES (p_Operation, p_ResourceId, p_VersionId, p_Version, p_Extension, p_ChangeTime);
END$$

CREATE OR REPLACE PROCEDURE AddDeleteResourceChangeLogRecord(IN p_Operation CHAR(1), IN p_ResourceId BIGINT, IN p_VersionId BIGINT,
  IN p_Version INT, IN p_Extension VARCHAR(255))
BEGIN
  INSERT INTO ResourceChangeLog (Operation, ResourceId, VersionId, Version, Extension, ChangeTime)
  VALUES (p_Operation, p_ResourceId, p_VersionId, p_Version, p_Extension, NULL);
END$$

CREATE OR REPLACE PROCEDURE ClearResourceChangeLog()
BEGIN
  DELETE FROM ResourceChangeLog;
END$$

CREATE OR REPLACE PROCEDURE GetResourceChangeLogRecords()
BEGIN
  SELECT ResourceChangeLogId, Operation, ResourceId, VersionId, Version, Extension, ChangeTime FROM ResourceChangeLog ORDER BY ResourceChangeLogId;
END$$

CREATE OR REPLACE PROCEDURE AddIterSite(IN p_Server VARCHAR(255), IN p_IterationId BIGINT)
BEGIN
  INSERT IGNORE INTO IterSite (Server, IterationId) VALUES (p_Server, p_IterationId);
END$$

CREATE OR REPLACE PROCEDURE DeleteAllIterSite(IN p_Server VARCHAR(255))
BEGIN
  DELETE FROM IterSite WHERE p_Server IS NULL OR Server = p_Server;
END$$

CREATE OR REPLACE PROCEDURE DeleteIterSite(IN p_IterationId BIGINT)
BEGIN
  DELETE FROM IterSite WHERE IterationId = p_IterationId;
END$$

CREATE OR REPLACE PROCEDURE GetIterSites(IN p_IterationId BIGINT)
BEGIN
  SELECT Server FROM IterSite WHERE IterationId = p_IterationId ORDER BY Server;
END$$

CREATE OR REPLACE PROCEDURE HasItersOnlyFoundOnSite(IN p_Server VARCHAR(255), OUT p_RETURN_VALUE INT)
BEGIN
  SET p_RETURN_VALUE = IF(EXISTS (SELECT 1 FROM IterSite s WHERE s.Server = p_Server
                                    AND NOT EXISTS (SELECT 1 FROM IterSite o WHERE o.IterationId = s.IterationId AND o.Server <> p_Server)), 1, 0);
END$$

CREATE OR REPLACE PROCEDURE GetACL(IN p_EntityId BIGINT)
BEGIN
  SELECT a.ACLId, e.UserGroupId, e.CanRead, e.CanWrite, e.CanDelete
    FROM ACL a JOIN ACE e ON e.ACLId = a.ACLId WHERE a.EntityId = p_EntityId ORDER BY e.UserGroupId;
END$$

CREATE OR REPLACE PROCEDURE kv_ParseACEs(IN p_Aces TEXT)
BEGIN
  DECLARE v_i INT DEFAULT 1;
  DECLARE v_n INT;
  DROP TEMPORARY TABLE IF EXISTS tmp_ace;
  CREATE TEMPORARY TABLE tmp_ace (UserGroupId BIGINT NOT NULL PRIMARY KEY, CanRead TINYINT UNSIGNED, CanWrite TINYINT UNSIGNED, CanDelete TINYINT UNSIGNED);
  SET v_n = CAST(IFNULL(ExtractValue(p_Aces, 'count(/ACES/ACE)'), 0) AS SIGNED);
  WHILE v_i <= v_n DO
    INSERT INTO tmp_ace (UserGroupId, CanRead, CanWrite, CanDelete)
    VALUES (CAST(ExtractValue(p_Aces, CONCAT('/ACES/ACE[', v_i, ']/@UserGroupId')) AS SIGNED),
            CAST(ExtractValue(p_Aces, CONCAT('/ACES/ACE[', v_i, ']/@CanRead')) AS UNSIGNED),
            CAST(ExtractValue(p_Aces, CONCAT('/ACES/ACE[', v_i, ']/@CanWrite')) AS UNSIGNED),
            CAST(ExtractValue(p_Aces, CONCAT('/ACES/ACE[', v_i, ']/@CanDelete')) AS UNSIGNED))
      ON DUPLICATE KEY UPDATE CanRead = VALUES(CanRead), CanWrite = VALUES(CanWrite), CanDelete = VALUES(CanDelete);
    SET v_i = v_i + 1;
  END WHILE;
END$$

CREATE OR REPLACE PROCEDURE GetACLUpdateRestrictions(IN p_EntityId BIGINT, IN p_Aces TEXT)
BEGIN
  DECLARE v_code INT;
  IF NOT EXISTS (SELECT 1 FROM Entity WHERE EntityId = p_EntityId) THEN
    SET v_code = 4001;
    SELECT v_code, p_EntityId;
  ELSE
    SELECT v_code, p_EntityId FROM DUAL WHERE 1 = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE UpdateACL(IN p_EntityId BIGINT, IN p_Aces TEXT)
BEGIN
  DECLARE v_acl BIGINT;
  DECLARE v_code INT;
  IF NOT EXISTS (SELECT 1 FROM Entity WHERE EntityId = p_EntityId) THEN
    SET v_code = 4001;
    SELECT v_code, p_EntityId;
  ELSE
    SELECT v_code, p_EntityId FROM DUAL WHERE 1 = 0;
    CALL kv_ParseACEs(p_Aces);
    SET v_acl = (SELECT ACLId FROM ACL WHERE EntityId = p_EntityId);
    IF v_acl IS NULL THEN
      INSERT INTO ACL (EntityId) VALUES (p_EntityId);
      SET v_acl = LAST_INSERT_ID();
    END IF;
    DELETE FROM ACE WHERE ACLId = v_acl;
    INSERT INTO ACE (ACLId, UserGroupId, CanRead, CanWrite, CanDelete)
      SELECT v_acl, UserGroupId, CanRead, CanWrite, CanDelete FROM tmp_ace;
    DROP TEMPORARY TABLE tmp_ace;
    SELECT v_acl;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE DeleteACLFromEntity(IN p_EntityId BIGINT)
BEGIN
  DELETE e FROM ACE e JOIN ACL a ON a.ACLId = e.ACLId WHERE a.EntityId = p_EntityId;
  DELETE FROM ACL WHERE EntityId = p_EntityId;
END$$

CREATE OR REPLACE PROCEDURE SfxPurgeAuditLog()
BEGIN
  DELETE FROM AuditLog WHERE ConnectionId = CONNECTION_ID();
END$$

CREATE OR REPLACE PROCEDURE SfxProcessAuditLog(IN p_UserId BIGINT, IN p_Access INT, IN p_Bypass TINYINT(1))
BEGIN
  DECLARE v_denied INT;
  DECLARE v_total BIGINT;
  DROP TEMPORARY TABLE IF EXISTS tmp_audit;
  CREATE TEMPORARY TABLE tmp_audit (EntityId BIGINT NOT NULL PRIMARY KEY, Allowed TINYINT NOT NULL DEFAULT 1);
  INSERT IGNORE INTO tmp_audit (EntityId) SELECT EntityId FROM AuditLog WHERE ConnectionId = CONNECTION_ID();
  IF p_Bypass = 0 THEN
    UPDATE tmp_audit t JOIN ACL a ON a.EntityId = t.EntityId
       SET t.Allowed = IF(EXISTS (SELECT 1 FROM ACE e WHERE e.ACLId = a.ACLId AND e.UserGroupId = p_UserId
                                    AND ((p_Access & 1) = 0 OR e.CanRead <> 0)
                                    AND ((p_Access & 2) = 0 OR e.CanWrite <> 0)
                                    AND ((p_Access & 4) = 0 OR e.CanDelete <> 0)), 1, 0);
  END IF;
  SET v_denied = IF(EXISTS (SELECT 1 FROM tmp_audit WHERE Allowed = 0), 1, 0);
  SET v_total = (SELECT COUNT(*) FROM tmp_audit);
  SELECT v_denied;
  SELECT EntityId FROM tmp_audit WHERE Allowed = 0;
  SELECT EntityId FROM tmp_audit WHERE 1 = 0;
  SELECT v_total;
  DROP TEMPORARY TABLE tmp_audit;
  DELETE FROM AuditLog WHERE ConnectionId = CONNECTION_ID();
END$$

DELIMITER ;
