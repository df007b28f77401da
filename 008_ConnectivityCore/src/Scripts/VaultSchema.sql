CREATE TABLE IF NOT EXISTS Entity (
  EntityId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EntityClassId BIGINT NOT NULL,
  EntityTypeId BIGINT NULL,
  CreateDate DATETIME NOT NULL,
  CreateUserId BIGINT NOT NULL,
  Active TINYINT(1) NOT NULL DEFAULT 1,
  KEY IX_Entity_Class (EntityClassId),
  KEY IX_Entity_Type (EntityTypeId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS Master (
  MasterId BIGINT NOT NULL PRIMARY KEY,
  TipIterationId BIGINT NULL,
  TipCommittedIterationId BIGINT NULL
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS Iteration (
  IterationId BIGINT NOT NULL PRIMARY KEY,
  MasterId BIGINT NOT NULL,
  IterationNumber INT NOT NULL DEFAULT 1,
  Comment TEXT NULL,
  KEY IX_Iteration_Master (MasterId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS Association (
  AssociationId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  FromId BIGINT NOT NULL,
  ToId BIGINT NOT NULL,
  EntityClassId BIGINT NOT NULL,
  KEY IX_Association_From (FromId),
  KEY IX_Association_To (ToId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS EntityType (
  EntityTypeId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(255) NULL,
  RequiredBySystem TINYINT(1) NOT NULL DEFAULT 0,
  EntityClassId BIGINT NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropertyDefinitionSource (
  SourceId BIGINT NOT NULL PRIMARY KEY,
  Name VARCHAR(255) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Property definitions and groups take their ids from one id space: the code tells a group's id from a definition's by value.
CREATE SEQUENCE IF NOT EXISTS PropertyIdSeq NOCACHE;

CREATE TABLE IF NOT EXISTS PropertyDef (
  PropertyDefId BIGINT NOT NULL DEFAULT (NEXT VALUE FOR PropertyIdSeq) PRIMARY KEY,
  EntityClassId BIGINT NOT NULL,
  SourceId BIGINT NOT NULL,
  PropertyId VARCHAR(255) NULL,
  PropertySetId VARCHAR(36) NULL,
  FriendlyName VARCHAR(255) NOT NULL,
  SystemName VARCHAR(255) NOT NULL,
  Description VARCHAR(1024) NOT NULL DEFAULT '',
  DataType VARCHAR(64) NOT NULL,
  Active TINYINT(1) NOT NULL DEFAULT 1,
  Intrinsic TINYINT(1) NOT NULL DEFAULT 0,
  KEY IX_PropertyDef_Class (EntityClassId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropertyDefAttr (
  PropertyDefAttrId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PropertyDefId BIGINT NOT NULL,
  AttrKind INT NOT NULL,
  AttrVal VARCHAR(4000) NULL,
  AttrValId BIGINT NULL,
  KEY IX_PropertyDefAttr_Def (PropertyDefId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS QueryKnowledge (
  QueryKnowledgeId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JoinTable VARCHAR(4000) NOT NULL,
  JoinTableAlias VARCHAR(64) NOT NULL,
  JoinColumn VARCHAR(255) NULL,
  SourceTableId BIGINT NULL,
  SourceColumn VARCHAR(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS IntrinsicPropertyMap (
  PropertyDefId BIGINT NOT NULL PRIMARY KEY,
  QueryKnowledgeId BIGINT NOT NULL,
  PropertyColumn VARCHAR(255) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS Property (
  EntityId BIGINT NOT NULL,
  PropertyDefId BIGINT NOT NULL,
  Value VARCHAR(4000) NULL,
  PRIMARY KEY (EntityId, PropertyDefId),
  KEY IX_Property_Def (PropertyDefId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS BigProperty (
  EntityId BIGINT NOT NULL,
  PropertyDefId BIGINT NOT NULL,
  TextProp LONGTEXT NULL,
  ImageProp LONGBLOB NULL,
  ImageCompressed TINYINT(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (EntityId, PropertyDefId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropertyGroup (
  PropertyGroupId BIGINT NOT NULL DEFAULT (NEXT VALUE FOR PropertyIdSeq) PRIMARY KEY,
  DisplayName VARCHAR(255) NOT NULL,
  SystemName VARCHAR(255) NOT NULL,
  Active TINYINT(1) NOT NULL DEFAULT 1
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropertyGroupLink (
  PropertyGroupID BIGINT NOT NULL,
  PropertyDefID BIGINT NOT NULL,
  Priority INT NOT NULL DEFAULT 0,
  PRIMARY KEY (PropertyGroupID, PropertyDefID)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS PropConstraintDef (
  PropConstraintDefId BIGINT NOT NULL PRIMARY KEY,
  Name VARCHAR(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropConstraintDefAttrKind (
  AttrKindId BIGINT NOT NULL PRIMARY KEY,
  Name VARCHAR(255) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropConstraintDefAttr (
  PropConstraintDefId BIGINT NOT NULL,
  AttrKindId BIGINT NOT NULL,
  AttrValue VARCHAR(4000) NULL,
  PRIMARY KEY (PropConstraintDefId, AttrKindId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropConstraint (
  PropConstraintId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PropertyDefId BIGINT NOT NULL,
  EntityTypeId BIGINT NULL,
  PropConstraintDefId BIGINT NOT NULL,
  Expression VARCHAR(4000) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS PropConstraintViolation (
  MasterId BIGINT NOT NULL,
  PropConstraintId BIGINT NOT NULL,
  PRIMARY KEY (MasterId, PropConstraintId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS RelationshipType (
  RelationshipTypeId BIGINT NOT NULL PRIMARY KEY,
  Name VARCHAR(255) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS RelationshipClass (
  RelationshipClassId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(255) NOT NULL,
  RelationshipTypeId BIGINT NOT NULL,
  ParentEntityClassId BIGINT NOT NULL,
  ChildEntityClassId BIGINT NOT NULL,
  RelationshipView VARCHAR(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS SearchableEntityClass (
  EntityClassId BIGINT NOT NULL PRIMARY KEY,
  FilterId BIGINT NULL,
  LatestFilterId BIGINT NULL
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS ACL (
  ACLId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EntityId BIGINT NOT NULL UNIQUE
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS ACE (
  ACLId BIGINT NOT NULL,
  UserGroupId BIGINT NOT NULL,
  CanRead TINYINT UNSIGNED NOT NULL DEFAULT 0,
  CanWrite TINYINT UNSIGNED NOT NULL DEFAULT 0,
  CanDelete TINYINT UNSIGNED NOT NULL DEFAULT 0,
  PRIMARY KEY (ACLId, UserGroupId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS AuditLog (
  AuditLogId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ConnectionId BIGINT NOT NULL DEFAULT (CONNECTION_ID()),
  EntityId BIGINT NOT NULL,
  KEY IX_AuditLog_Connection (ConnectionId)
) ENGINE=InnoDB;

CREATE OR REPLACE VIEW vw_AuditLog AS SELECT AuditLogId, ConnectionId, EntityId FROM AuditLog;

CREATE TABLE IF NOT EXISTS IterSite (
  Server VARCHAR(255) NOT NULL,
  IterationId BIGINT NOT NULL,
  Checksum INT NULL,
  PRIMARY KEY (IterationId, Server)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS ResourceChangeLog (
  ResourceChangeLogId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Operation CHAR(1) NULL,
  ResourceId BIGINT NOT NULL,
  VersionId BIGINT NOT NULL,
  Version INT NOT NULL,
  Extension VARCHAR(255) NULL,
  ChangeTime DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- v_User reads the vault's own system database: the one whose KnowledgeVault names this database (the vault's row
-- is written before its scripts run), else the first one found.
SET @kv_sysdb = NULL;
DELIMITER $$
BEGIN NOT ATOMIC
  DECLARE CONTINUE HANDLER FOR SQLEXCEPTION BEGIN END;
  FOR s IN (SELECT t.TABLE_SCHEMA AS db FROM information_schema.TABLES t
              JOIN information_schema.TABLES u ON u.TABLE_SCHEMA = t.TABLE_SCHEMA AND u.TABLE_NAME = 'usergroup'
             WHERE t.TABLE_NAME = 'knowledgevault' AND t.TABLE_SCHEMA <> DATABASE() ORDER BY t.TABLE_SCHEMA) DO
    SET @kv_n = 0;
    SET @kv_stmt = CONCAT('SELECT COUNT(*) INTO @kv_n FROM `', REPLACE(s.db, '`', '``'), '`.KnowledgeVault WHERE Name = DATABASE()');
    PREPARE kv_st FROM @kv_stmt;
    EXECUTE kv_st;
    DEALLOCATE PREPARE kv_st;
    IF @kv_n > 0 AND @kv_sysdb IS NULL THEN
      SET @kv_sysdb = s.db;
    END IF;
  END FOR;
END$$
DELIMITER ;
SET @kv_sysdb = IFNULL(@kv_sysdb, (SELECT MIN(t.TABLE_SCHEMA) FROM information_schema.TABLES t
                  JOIN information_schema.TABLES u ON u.TABLE_SCHEMA = t.TABLE_SCHEMA AND u.TABLE_NAME = 'usergroup'
                 WHERE t.TABLE_NAME = 'knowledgevault' AND t.TABLE_SCHEMA <> DATABASE()));
SET @kv_stmt = IF(@kv_sysdb IS NULL,
  'CREATE OR REPLACE VIEW v_User AS SELECT CAST(NULL AS SIGNED) AS UserGroupID, CAST(NULL AS CHAR(255)) AS UserGroupName, CAST(NULL AS CHAR(255)) AS FirstName, CAST(NULL AS CHAR(255)) AS LastName FROM DUAL WHERE 1 = 0',
  CONCAT('CREATE OR REPLACE VIEW v_User AS SELECT UserGroupId AS UserGroupID, Name AS UserGroupName, FirstName, LastName FROM `',
         REPLACE(@kv_sysdb, '`', '``'), '`.UserGroup WHERE IsGroup = 0'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;
