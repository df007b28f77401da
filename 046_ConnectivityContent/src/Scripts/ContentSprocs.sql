-- Procedures of a library's content (Connectivity.Content.DataAccess.ContentStore calls them).
-- Guids are CHAR(36) text; a NULL filter parameter matches every row.

DROP PROCEDURE IF EXISTS ContentAddObject;
DELIMITER $$
CREATE PROCEDURE ContentAddObject(IN p_ObjectId CHAR(36), IN p_TypeNamespace VARCHAR(100), IN p_TypeName VARCHAR(100),
  IN p_VersionId CHAR(36), IN p_Lang VARCHAR(32), IN p_Name VARCHAR(255), IN p_SourceLibraryId BIGINT, IN p_SourceVersionId CHAR(36))
BEGIN
  INSERT INTO ContentObject (ObjectId, TypeNamespace, TypeName, VersionId, Lang, Name, SourceLibraryId, SourceVersionId, CreateDate, ModifyDate)
  VALUES (p_ObjectId, p_TypeNamespace, p_TypeName, p_VersionId, p_Lang, p_Name, p_SourceLibraryId, p_SourceVersionId, UTC_TIMESTAMP(), UTC_TIMESTAMP());
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentUpdateObject;
DELIMITER $$
CREATE PROCEDURE ContentUpdateObject(IN p_ObjectId CHAR(36), IN p_VersionId CHAR(36), IN p_Lang VARCHAR(32), IN p_Name VARCHAR(255), IN p_SourceVersionId CHAR(36))
BEGIN
  UPDATE ContentObject SET VersionId = p_VersionId, Lang = COALESCE(p_Lang, Lang), Name = COALESCE(p_Name, Name),
    SourceVersionId = COALESCE(p_SourceVersionId, SourceVersionId), ModifyDate = UTC_TIMESTAMP()
  WHERE ObjectId = p_ObjectId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentGetObjects;
DELIMITER $$
CREATE PROCEDURE ContentGetObjects(IN p_ObjectId CHAR(36), IN p_TypeName VARCHAR(100), IN p_DerivedOnly TINYINT(1))
BEGIN
  SELECT ObjectId, TypeNamespace, TypeName, VersionId, Lang, Name, SourceLibraryId, SourceVersionId
  FROM ContentObject
  WHERE (p_ObjectId IS NULL OR ObjectId = p_ObjectId)
    AND (p_TypeName IS NULL OR TypeName = p_TypeName)
    AND (p_DerivedOnly = 0 OR SourceLibraryId IS NOT NULL)
  ORDER BY CreateDate, Name, ObjectId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentDeleteObject;
DELIMITER $$
CREATE PROCEDURE ContentDeleteObject(IN p_ObjectId CHAR(36))
BEGIN
  DELETE FROM ContentObjectData WHERE ObjectId = p_ObjectId;
  DELETE FROM ContentFamilyProperty WHERE FamilyId = p_ObjectId;
  DELETE FROM ContentObject WHERE ObjectId = p_ObjectId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentSetObjectData;
DELIMITER $$
CREATE PROCEDURE ContentSetObjectData(IN p_ObjectId CHAR(36), IN p_DataNamespace VARCHAR(100), IN p_Aspect VARCHAR(100),
  IN p_AspectIndex VARCHAR(100), IN p_Format VARCHAR(100), IN p_VersionId CHAR(36), IN p_Data LONGBLOB)
BEGIN
  INSERT INTO ContentObjectData (ObjectId, DataNamespace, Aspect, AspectIndex, Format, VersionId, Data)
  VALUES (p_ObjectId, p_DataNamespace, p_Aspect, COALESCE(p_AspectIndex, ''), p_Format, p_VersionId, p_Data)
  ON DUPLICATE KEY UPDATE Format = VALUES(Format), VersionId = VALUES(VersionId), Data = VALUES(Data);
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentGetObjectData;
DELIMITER $$
CREATE PROCEDURE ContentGetObjectData(IN p_ObjectId CHAR(36), IN p_DataNamespace VARCHAR(100), IN p_Aspect VARCHAR(100), IN p_AspectIndex VARCHAR(100))
BEGIN
  SELECT Aspect, AspectIndex, Format, VersionId, Data
  FROM ContentObjectData
  WHERE ObjectId = p_ObjectId
    AND (p_DataNamespace IS NULL OR DataNamespace = p_DataNamespace)
    AND (p_Aspect IS NULL OR Aspect = p_Aspect)
    AND (p_AspectIndex IS NULL OR AspectIndex = p_AspectIndex)
  ORDER BY DataId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentDeleteObjectData;
DELIMITER $$
CREATE PROCEDURE ContentDeleteObjectData(IN p_ObjectId CHAR(36), IN p_DataNamespace VARCHAR(100), IN p_Aspect VARCHAR(100), IN p_AspectIndex VARCHAR(100))
BEGIN
  DELETE FROM ContentObjectData
  WHERE ObjectId = p_ObjectId
    AND (p_DataNamespace IS NULL OR DataNamespace = p_DataNamespace)
    AND (p_Aspect IS NULL OR Aspect = p_Aspect)
    AND (p_AspectIndex IS NULL OR AspectIndex = p_AspectIndex);
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentDeleteFamilyProperties;
DELIMITER $$
CREATE PROCEDURE ContentDeleteFamilyProperties(IN p_FamilyId CHAR(36))
BEGIN
  DELETE FROM ContentFamilyProperty WHERE FamilyId = p_FamilyId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentAddFamilyProperty;
DELIMITER $$
CREATE PROCEDURE ContentAddFamilyProperty(IN p_FamilyId CHAR(36), IN p_Kind VARCHAR(8), IN p_Name VARCHAR(255), IN p_PropIndex VARCHAR(64), IN p_Value TEXT)
BEGIN
  INSERT INTO ContentFamilyProperty (FamilyId, Kind, Name, PropIndex, Value)
  VALUES (p_FamilyId, p_Kind, p_Name, COALESCE(p_PropIndex, ''), p_Value);
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentGetFamilyProperties;
DELIMITER $$
CREATE PROCEDURE ContentGetFamilyProperties()
BEGIN
  SELECT FamilyId, Kind, Name, PropIndex, Value FROM ContentFamilyProperty ORDER BY FamilyId, Kind, PropIndex;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentClear;
DELIMITER $$
CREATE PROCEDURE ContentClear()
BEGIN
  DELETE FROM ContentObjectData;
  DELETE FROM ContentFamilyProperty;
  DELETE FROM ContentObject;
  DELETE FROM CategoryParameter;
  DELETE FROM Category;
  DELETE FROM CategoryDomain;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentAddDomain;
DELIMITER $$
CREATE PROCEDURE ContentAddDomain(IN p_Name VARCHAR(255), IN p_Hidden TINYINT(1), IN p_VersionId CHAR(36), OUT p_DomainId BIGINT)
BEGIN
  INSERT INTO CategoryDomain (Name, Hidden, VersionId) VALUES (p_Name, p_Hidden, p_VersionId);
  SET p_DomainId = LAST_INSERT_ID();
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentGetDomains;
DELIMITER $$
CREATE PROCEDURE ContentGetDomains()
BEGIN
  SELECT DomainId, Name, Hidden, VersionId FROM CategoryDomain ORDER BY DomainId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentSetDomainVersion;
DELIMITER $$
CREATE PROCEDURE ContentSetDomainVersion(IN p_DomainId BIGINT, IN p_VersionId CHAR(36))
BEGIN
  UPDATE CategoryDomain SET VersionId = p_VersionId WHERE DomainId = p_DomainId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentAddCategory;
DELIMITER $$
CREATE PROCEDURE ContentAddCategory(IN p_DomainId BIGINT, IN p_InternalName CHAR(36), IN p_Name VARCHAR(255), IN p_ParentId BIGINT,
  IN p_Names TEXT, IN p_Attributes TEXT, IN p_Icon LONGBLOB, OUT p_CategoryId BIGINT)
BEGIN
  INSERT INTO Category (DomainId, InternalName, Name, ParentId, Names, Attributes, Icon)
  VALUES (p_DomainId, p_InternalName, p_Name, p_ParentId, p_Names, p_Attributes, p_Icon);
  SET p_CategoryId = LAST_INSERT_ID();
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentGetCategories;
DELIMITER $$
CREATE PROCEDURE ContentGetCategories(IN p_DomainId BIGINT)
BEGIN
  SELECT CategoryId, DomainId, InternalName, Name, ParentId, Names, Attributes, Icon
  FROM Category
  WHERE (p_DomainId IS NULL OR DomainId = p_DomainId)
  ORDER BY CategoryId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentUpdateCategory;
DELIMITER $$
CREATE PROCEDURE ContentUpdateCategory(IN p_CategoryId BIGINT, IN p_Names TEXT, IN p_Attributes TEXT, IN p_Icon LONGBLOB)
BEGIN
  UPDATE Category SET Names = COALESCE(p_Names, Names), Attributes = COALESCE(p_Attributes, Attributes), Icon = COALESCE(p_Icon, Icon)
  WHERE CategoryId = p_CategoryId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentDeleteCategory;
DELIMITER $$
CREATE PROCEDURE ContentDeleteCategory(IN p_CategoryId BIGINT)
BEGIN
  DELETE FROM CategoryParameter WHERE CategoryId = p_CategoryId;
  DELETE FROM Category WHERE CategoryId = p_CategoryId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentAddCategoryParameter;
DELIMITER $$
CREATE PROCEDURE ContentAddCategoryParameter(IN p_CategoryId BIGINT, IN p_ParentParameterId BIGINT, IN p_InternalName CHAR(36),
  IN p_DisplayName VARCHAR(255), IN p_DisplayNameId CHAR(36), IN p_UnitType VARCHAR(255), IN p_NoIndex TINYINT(1), IN p_IsOptional TINYINT(1),
  IN p_IsModifier TINYINT(1), IN p_IsLocalizable TINYINT(1), IN p_IsDefinitionOnly TINYINT(1), IN p_BaseParamName CHAR(36),
  IN p_Names TEXT, IN p_Attributes TEXT, OUT p_ParameterId BIGINT)
BEGIN
  INSERT INTO CategoryParameter (CategoryId, ParentParameterId, InternalName, DisplayName, DisplayNameId, UnitType, NoIndex, IsOptional,
    IsModifier, IsLocalizable, IsDefinitionOnly, BaseParamName, Names, Attributes)
  VALUES (p_CategoryId, p_ParentParameterId, p_InternalName, p_DisplayName, p_DisplayNameId, p_UnitType, p_NoIndex, p_IsOptional,
    p_IsModifier, p_IsLocalizable, p_IsDefinitionOnly, p_BaseParamName, p_Names, p_Attributes);
  SET p_ParameterId = LAST_INSERT_ID();
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentGetCategoryParameters;
DELIMITER $$
CREATE PROCEDURE ContentGetCategoryParameters(IN p_CategoryId BIGINT)
BEGIN
  SELECT ParameterId, ParentParameterId, InternalName, DisplayName, DisplayNameId, UnitType, NoIndex, IsOptional, IsModifier,
    IsLocalizable, IsDefinitionOnly, BaseParamName, Names, Attributes
  FROM CategoryParameter WHERE CategoryId = p_CategoryId ORDER BY ParameterId;
END $$
DELIMITER ;

DROP PROCEDURE IF EXISTS ContentDeleteCategoryParameter;
DELIMITER $$
CREATE PROCEDURE ContentDeleteCategoryParameter(IN p_ParameterId BIGINT)
BEGIN
  DELETE FROM CategoryParameter WHERE ParameterId = p_ParameterId;
END $$
DELIMITER ;
