-- Content of a knowledge library (Connectivity.Content): families and their aspects (objects and
-- their data), the properties searched in, category domains, categories and their parameters.
-- Run in a library database by ContentServiceInstall; every statement may run again.

CREATE TABLE IF NOT EXISTS ContentObject (
  ObjectId CHAR(36) NOT NULL PRIMARY KEY,
  TypeNamespace VARCHAR(100) NOT NULL,
  TypeName VARCHAR(100) NOT NULL,
  VersionId CHAR(36) NOT NULL,
  Lang VARCHAR(32) NULL,
  Name VARCHAR(255) NULL,
  SourceLibraryId BIGINT NULL,
  SourceVersionId CHAR(36) NULL,
  CreateDate DATETIME NOT NULL,
  ModifyDate DATETIME NOT NULL
);

CREATE TABLE IF NOT EXISTS ContentObjectData (
  DataId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ObjectId CHAR(36) NOT NULL,
  DataNamespace VARCHAR(100) NOT NULL,
  Aspect VARCHAR(100) NOT NULL,
  AspectIndex VARCHAR(100) NOT NULL DEFAULT '',
  Format VARCHAR(100) NULL,
  VersionId CHAR(36) NOT NULL,
  Data LONGBLOB NULL,
  UNIQUE KEY UX_ContentObjectData (ObjectId, DataNamespace, Aspect, AspectIndex)
);

CREATE TABLE IF NOT EXISTS ContentFamilyProperty (
  FamilyId CHAR(36) NOT NULL,
  Kind VARCHAR(8) NOT NULL,
  Name VARCHAR(255) NOT NULL,
  PropIndex VARCHAR(64) NOT NULL DEFAULT '',
  Value TEXT NULL,
  KEY IX_ContentFamilyProperty (FamilyId)
);

CREATE TABLE IF NOT EXISTS CategoryDomain (
  DomainId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(255) NOT NULL,
  Hidden TINYINT(1) NOT NULL DEFAULT 0,
  VersionId CHAR(36) NOT NULL,
  UNIQUE KEY UX_CategoryDomain (Name)
);

CREATE TABLE IF NOT EXISTS Category (
  CategoryId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DomainId BIGINT NOT NULL,
  InternalName CHAR(36) NOT NULL,
  Name VARCHAR(255) NOT NULL,
  ParentId BIGINT NULL,
  Names TEXT NULL,
  Attributes TEXT NULL,
  Icon LONGBLOB NULL,
  UNIQUE KEY UX_CategoryInternalName (InternalName),
  UNIQUE KEY UX_CategoryName (DomainId, Name)
);

CREATE TABLE IF NOT EXISTS CategoryParameter (
  ParameterId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CategoryId BIGINT NOT NULL,
  ParentParameterId BIGINT NULL,
  InternalName CHAR(36) NOT NULL,
  DisplayName VARCHAR(255) NULL,
  DisplayNameId CHAR(36) NOT NULL,
  UnitType VARCHAR(255) NULL,
  NoIndex TINYINT(1) NOT NULL DEFAULT 0,
  IsOptional TINYINT(1) NOT NULL DEFAULT 0,
  IsModifier TINYINT(1) NOT NULL DEFAULT 0,
  IsLocalizable TINYINT(1) NOT NULL DEFAULT 0,
  IsDefinitionOnly TINYINT(1) NOT NULL DEFAULT 0,
  BaseParamName CHAR(36) NULL,
  Names TEXT NULL,
  Attributes TEXT NULL,
  KEY IX_CategoryParameter (CategoryId)
);
