/*
 * Installs the vault's own database content on top of ServiceInstallBase. The constructor
 * registers one schema script, one stored-procedure script and one init script; two overridden
 * hooks then fill master data (roles, permissions, filter-config options) and regular data
 * (property definitions, units of measure, BOM structures, query knowledge). The two data steps
 * are tied by negative intrinsic ids: InitializePropertyDefs creates 17 intrinsic definitions from
 * -10 to -50, and InitializeCoreKnowledge maps each of those ids to a column of a knowledge row.
 * Those knowledge rows are built from the static table names and SELECT strings at the end of the
 * class. Each hook calls its base version first, and the data hook creates the definitions before
 * the mapping that refers to them.
 */
using System;
using System.Reflection;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using static Connectivity.Core.Objects.Permission;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Holds no instance state of its own. Everything it writes goes through the inherited
	/// collaborators (PropertyDefinitions, Roles, Users, Files, KnowledgeMasters, QueryKnowledge,
	/// IntrinsicPropertyMap, Relationships, SearchableEntityClass), and ordering comes from the
	/// base class calling the two overridden hooks.
	/// </summary>
	public class DesignVaultServiceInstall : ServiceInstallBase
	{
		//App database installation portion objects
		private const string SCHEMA_SCRIPT = "DocSchema.sql";
		/// <summary>
		/// The three script names are only stored here. The constructor wraps each one in a
		/// single-element array and hands it to the matching base setter, so adding a script means
		/// extending one of those arrays.
		/// </summary>
		private const string SPROC_SCRIPT = "DocSprocs.sql";
		private const string INIT_SCRIPT = "DocInit.sql";
		/// <summary>
		/// These are passed as the system-name argument of Roles.AddRole. The display name and
		/// description come from the resource file and may differ per culture, but this string
		/// stays fixed and is public.
		/// </summary>
		public const string VAULTEDITOR_ROLE_SYS_NAME = "Vault Editor";
		public const string VAULTCONSUMER_ROLE_SYS_NAME = "Vault Consumer";

		#region ServiceInstallBase

		/// <summary>
		/// Only registers the script names with the base class. No data is written here; rows are
		/// added later, when the base class invokes the two initialization hooks below.
		/// </summary>
		public DesignVaultServiceInstall()
		{
            SetSchemaScripts(new string[] { SCHEMA_SCRIPT });
            SetSprocScripts(new string[] { SPROC_SCRIPT });
			SetInitScripts(new string[] { INIT_SCRIPT });
		}

		/// <summary>
		/// The base master data runs first. After that, the Administrator role and Guest user that
		/// InitializeRolesAndPermissions looks up by system name must exist.
		/// </summary>
		protected override void OnInitializeMasterData()
		{
			base.OnInitializeMasterData();
			InitializeRolesAndPermissions();
			InitializeMasterKnowledgeOptions();
		}

		/// <summary>
		/// The order is significant. InitializePropertyDefs creates the intrinsic ids -10 to -50
		/// and the attribute rows for -45 and -46. InitializeCoreKnowledge runs last, so every id
		/// it maps, and every attribute row its status and classification queries join to, has
		/// already been added.
		/// </summary>
		protected override void OnInitializeData()
		{
			base.OnInitializeData();
			InitializePropertyDefs();
			InitializeUnitOfMeasures();
			InitializeBOMStructures();
			InitializeCoreKnowledge();
		}

		/// <summary>
		/// Registers every property definition the vault knows. Intrinsic definitions get fixed
		/// negative ids. File-property definitions are keyed by an id string within a
		/// property-group Guid and come in two sets: EntityClass.SingleFile entries, most followed
		/// by an attribute call on the returned id, and EntityClass.IteratedItem entries with no
		/// attributes. All friendly names except a handful of literals come from one resource set.
		/// </summary>
		private void InitializePropertyDefs()
		{
			// Friendly names are looked up by key in this resource set. GetString throws
			// MissingManifestResourceException if no resource set with this base name can be found
			// for the assembly. It returns null for a key that the set does not contain.
			System.Resources.ResourceManager rscMgr = new System.Resources.ResourceManager("Connectivity.Document.DataAccess.PropertyFriendlyNameResources", 
                                                                                           System.Reflection.Assembly.GetCallingAssembly());
			// These Guids only identify property groups; the trailing comments name them. Guid
			// parsing ignores letter case, so the mixed upper- and lower-case hex here makes no
			// difference to the values.
			Guid OriginalFileInfoPropertyGroupID = new Guid("4f7c80a7-9a91-4be9-bddb-23bb47183ad0"); //Original File Information
			Guid DocPropertyGroupID = new Guid("6da2a644-4bdd-411b-aeb5-972e2ca1504c"); //Document Revision Information
			Guid EngineeringPropertyGroupID = new Guid("E5FE04EC-9FF6-49c8-A8E2-DD06BBDFCEC4"); //Engineering
			Guid FilePropertyGroupID = new Guid("84f067ca-dcfb-4864-b2bd-7a5671bf553a"); //File Information
			Guid LifecyclePropertyGroupID = new Guid("4B42BE8A-137A-401C-B9B2-2EAF8619224A"); //Life Cycle
			Guid FilePropertyGroupGUID = new Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"); //Summary information
		    Guid Word95SummaryInfoPropGroupId = new Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"); // Word 95 Summary Information
		    Guid DocPropGroupId = new Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"); // Document Summary Information
		    Guid ImagePropGroupId = new Guid("64440492-4C8B-11D1-8B70-080036B11A03");  //Image properties
		    Guid InventorEquationTableGroupId = new Guid("32853F0F-3444-11D1-9E93-0060B03C1CA6");
            Guid InventorFileProperties108GroupId = new Guid("D861FB30-3136-11D1-9E92-0060B03C1CA6");  // iProperties_108 Property Set
            Guid InventorFilePropertiesGroupId = new Guid("D5CDD505-2E9C-101B-9397-08002B2CF9AE");  // Document Summary Information (Inventor File Properties)
            Guid InventorComponentProperties = new Guid("95AE2F83-9A10-45AB-8C7A-FE7096EF8659");  // Inventor component special properties
            // Intrinsic definitions take: fixed negative id, a small counter, group Guid,
            // localized friendly name, system name, SQL Server type name and entity class. All 17
            // use EntityClass.IteratedItem. The counter starts at 0 within each group id: -20,
            // -21, -22 get 0, 1, 2 in the revision group.
            PropertyDefinitions.AddPropertyDefIntrinsic(-20, 0, DocPropertyGroupID, rscMgr.GetString("VersionNumber"), "VersionNumber", "int", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-21, 1, DocPropertyGroupID, rscMgr.GetString("Comment"), "Comment", "nvarchar", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-22, 2, DocPropertyGroupID, rscMgr.GetString("MaxIterationNumber"), "MaxIterationNumber", "int", EntityClass.IteratedItem);
			// -50 is the only definition placed in the Engineering group. Its value comes later
			// from the attachment-count knowledge row mapped in InitializeCoreKnowledge.
			PropertyDefinitions.AddPropertyDefIntrinsic(-50, 0, EngineeringPropertyGroupID, rscMgr.GetString("NumManualAttachments"), "NumManualAttachments", "int", EntityClass.IteratedItem);
			// The calls are not in counter order: -11 (counter 1) is added before -10 (counter 0),
			// and the same happens with -31 and -30 below. The counter argument, not the call
			// sequence, carries the 0, 1, 2… numbering within a group.
			PropertyDefinitions.AddPropertyDefIntrinsic(-11, 1, OriginalFileInfoPropertyGroupID, rscMgr.GetString("DateVersionCreated"), "DateVersionCreated", "datetime", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-10, 0, OriginalFileInfoPropertyGroupID, rscMgr.GetString("CreateUserName"), "CreateUserName", "nvarchar", EntityClass.IteratedItem);			
			PropertyDefinitions.AddPropertyDefIntrinsic(-31, 1, FilePropertyGroupID, rscMgr.GetString("CheckInDate"), "CheckInDate", "datetime", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-30, 0, FilePropertyGroupID, rscMgr.GetString("ClientFileName"), "ClientFileName", "nvarchar", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-32, 2, FilePropertyGroupID, rscMgr.GetString("ModDate"), "ModDate", "datetime", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-33, 3, FilePropertyGroupID, rscMgr.GetString("ItemLinked"), "ItemLinked", "bit", EntityClass.IteratedItem);		
			PropertyDefinitions.AddPropertyDefIntrinsic(-40, 0, LifecyclePropertyGroupID, rscMgr.GetString("CheckoutLocalSpec"), "CheckoutLocalSpec", "nvarchar", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-41, 1, LifecyclePropertyGroupID, rscMgr.GetString("CheckoutMachine"), "CheckoutMachine", "nvarchar", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-42, 2, LifecyclePropertyGroupID, rscMgr.GetString("CheckoutUserName"), "CheckoutUserName", "nvarchar", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-43, 3, LifecyclePropertyGroupID, rscMgr.GetString("FileLocked"), "FileLocked", "bit", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-44, 4, LifecyclePropertyGroupID, rscMgr.GetString("FileHidden"), "FileHidden", "bit", EntityClass.IteratedItem);
			PropertyDefinitions.AddPropertyDefIntrinsic(-45, 5, LifecyclePropertyGroupID, rscMgr.GetString("FileStatus"), "FileStatus", "nvarchar", EntityClass.IteratedItem);
			// -45 gets three attribute rows with values 0, 1 and 2, all with the same second
			// argument 2. FileStatusTable later joins FileMaster to PropertyDefAttr rows whose
			// PropertyDefId is -45, so these rows are what that query can return.
			PropertyDefinitions.AddPropertyDefAttribute(-45, 2, rscMgr.GetString("FileStatusUnknown"), 0);
			PropertyDefinitions.AddPropertyDefAttribute(-45, 2, rscMgr.GetString("FileStatusNeedsUpdating"), 1);
			PropertyDefinitions.AddPropertyDefAttribute(-45, 2, rscMgr.GetString("FileStatusUpToDate"), 2);
			PropertyDefinitions.AddPropertyDefIntrinsic(-46, 6, LifecyclePropertyGroupID, rscMgr.GetString("FileClassification"), "FileClassification", "nvarchar", EntityClass.IteratedItem);
			// The six classification attribute rows reuse the constant 2 and take their values
			// from the FileClassification members. FileClassificationTable joins to
			// PropertyDefAttr rows with PropertyDefId -46, which are added here.
			PropertyDefinitions.AddPropertyDefAttribute(-46, 2, rscMgr.GetString("FileClassificationAttributeNone"), FileClassification.None);
			PropertyDefinitions.AddPropertyDefAttribute(-46, 2, rscMgr.GetString("FileClassificationAttributeDesignVisualization"), FileClassification.DesignVisualization);
			PropertyDefinitions.AddPropertyDefAttribute(-46, 2, rscMgr.GetString("FileClassificationAttributeDesignDocument"), FileClassification.DesignDocument);
			PropertyDefinitions.AddPropertyDefAttribute(-46, 2, rscMgr.GetString("FileClassificationAttributeConfigurationFactory"), FileClassification.ConfigurationFactory);
			PropertyDefinitions.AddPropertyDefAttribute(-46, 2, rscMgr.GetString("FileClassificationAttributeConfigurationMember"), FileClassification.ConfigurationMember);
			PropertyDefinitions.AddPropertyDefAttribute(-46, 2, rscMgr.GetString("FileClassificationAttributeElectricalProject"), FileClassification.ElectricalProject);

			// AddPropertyDef(PropDefID,      PropGroupID,             FriendlyName,                    DBColumn,           Type,   FileCategories,          PropertyDefSource.Original)
            PropertyDefinitions.AddPropertyDef("12", FilePropertyGroupGUID, rscMgr.GetString("FileSize"), "FileSize", "bigint", EntityClass.IteratedItem, PropertyDefSource.Original);
            // These three entries go in the group held by FilePropertyGroupGUID with
            // EntityClass.IteratedItem. Unlike the numeric ids further down, they have no
            // attribute call, and FileSize is the only bigint column in this method.
            PropertyDefinitions.AddPropertyDef("14", FilePropertyGroupGUID, rscMgr.GetString("LastWrite"), "LastWrite", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("15", FilePropertyGroupGUID, rscMgr.GetString("CreateDate"), "CreateDate", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);

            // (Word 95) summary information
            long indexedAttr;
            // AddPropertyDef returns the id of the new definition. indexedAttr is reused for each
            // entry so that the next AddPropertyDefAttribute call targets the definition just
            // added. Most entries pass (3, 3); a later subset passes (3, 1).
            indexedAttr = PropertyDefinitions.AddPropertyDef("2", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocTitle"), "Title", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("3", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocSubject"), "Subject", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("4", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocAuthor"), "Author", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("5", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocKeywords"), "Keywords", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("6", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocComments"), "Comments", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("9", Word95SummaryInfoPropGroupId, rscMgr.GetString("CompRevision"), "Revision", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);

            // Document summary information
            indexedAttr = PropertyDefinitions.AddPropertyDef("2", DocPropGroupId, rscMgr.GetString("DocCategory"), "Category", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            // Ids "2", "14" and "15" also appear in other groups in this method. A definition is
            // added under an id string together with a group Guid, and the same id string is
            // reused across groups.
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("14", DocPropGroupId, rscMgr.GetString("DocManager"), "Manager", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("15", DocPropGroupId, rscMgr.GetString("DocCompany"), "Company", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);

            // Inventor Equation properties
            indexedAttr = PropertyDefinitions.AddPropertyDef("4", InventorEquationTableGroupId, rscMgr.GetString("CompCreationTime"), "CreationTime", "datetime", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            // Mixed types start here: CreationTime and the later date fields are datetime, Cost is
            // float and DesignStatus is int. Each still receives the same (3, 3) attribute pair as
            // the nvarchar entries.
            indexedAttr = PropertyDefinitions.AddPropertyDef("5", InventorEquationTableGroupId, rscMgr.GetString("PartNumber"), "PartNumber", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("7", InventorEquationTableGroupId, rscMgr.GetString("Project"), "Project", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("9", InventorEquationTableGroupId, rscMgr.GetString("CostCenter"), "CostCenter", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("10", InventorEquationTableGroupId, rscMgr.GetString("CheckedBy"), "CheckedBy", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("11", InventorEquationTableGroupId, rscMgr.GetString("DateChecked"), "DateChecked", "datetime", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("12", InventorEquationTableGroupId, rscMgr.GetString("EngrApprovedBy"), "EngrApprovedBy", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("13", InventorEquationTableGroupId, rscMgr.GetString("EngrDateApproved"), "EngrDateApproved", "datetime", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("17", InventorEquationTableGroupId, rscMgr.GetString("UserStatus"), "UserStatus", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("20", InventorEquationTableGroupId, rscMgr.GetString("Material"), "Material", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("23", InventorEquationTableGroupId, rscMgr.GetString("CatalogWebLink"), "WebLink", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("29", InventorEquationTableGroupId, rscMgr.GetString("Description"), "Description", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("30", InventorEquationTableGroupId, rscMgr.GetString("Vendor"), "Vendor", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("34", InventorEquationTableGroupId, rscMgr.GetString("MfgApprovedBy"), "MfgApprovedBy", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("35", InventorEquationTableGroupId, rscMgr.GetString("MfgDateApproved"), "MfgDateApproved", "datetime", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("36", InventorEquationTableGroupId, rscMgr.GetString("Cost"), "Cost", "float", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("40", InventorEquationTableGroupId, rscMgr.GetString("DesignStatus"), "DesignStatus", "int", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("41", InventorEquationTableGroupId, rscMgr.GetString("Designer"), "Designer", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("42", InventorEquationTableGroupId, rscMgr.GetString("Engineer"), "Engineer", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("43", InventorEquationTableGroupId, rscMgr.GetString("Authority"), "Authority", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            // For this entry both the id string and the column name contain a space ("Stock
            // Number"). The IteratedItem entry for the same id further down uses the same spaced
            // column name.
            indexedAttr = PropertyDefinitions.AddPropertyDef("55", InventorEquationTableGroupId, rscMgr.GetString("StockNumber"), "Stock Number", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);

            //Iventor iProperties_108 Properties
            indexedAttr = PropertyDefinitions.AddPropertyDef("Standard", InventorEquationTableGroupId, rscMgr.GetString("Standard"), "Standard", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            // Unlike the numeric ids above, the ids from here on are names, and the column name
            // repeats the id including any spaces. These entries still use the same group Guid as
            // the previous block, not the one from the block's comment.
            indexedAttr = PropertyDefinitions.AddPropertyDef("Description 2", InventorEquationTableGroupId, rscMgr.GetString("Description2"), "Description 2", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Standard 2", InventorEquationTableGroupId, rscMgr.GetString("Standard2"), "Standard 2", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Material 2", InventorEquationTableGroupId, rscMgr.GetString("Material2"), "Material 2", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Mass", InventorEquationTableGroupId, rscMgr.GetString("Mass"), "Mass", "float", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Price", InventorEquationTableGroupId, rscMgr.GetString("Price"), "Price", "float", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            // Measurement is the first entry in this block given (3, 1) instead of (3, 3). Its
            // neighbours Mass and Price, also float, keep (3, 3).
            indexedAttr = PropertyDefinitions.AddPropertyDef("Measurement", InventorEquationTableGroupId, rscMgr.GetString("Measurement"), "Measurement", "float", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Assembly Name", InventorEquationTableGroupId, rscMgr.GetString("AssemblyName"), "Assembly Name", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Currency", InventorEquationTableGroupId, rscMgr.GetString("Currency"), "Currency", "float", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("ID Number", InventorEquationTableGroupId, rscMgr.GetString("IDNumber"), "ID Number", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Manufacturer ID", InventorEquationTableGroupId, rscMgr.GetString("ManufacturerID"), "Manufacturer ID", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Manufacturer Part Number", InventorEquationTableGroupId, rscMgr.GetString("ManufacturerPartNumber"), "Manufacturer Part Number", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Manufacturer", InventorEquationTableGroupId, rscMgr.GetString("Manufacturer"), "Manufacturer", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Parts List Name", InventorEquationTableGroupId, rscMgr.GetString("PartsListName"), "Parts List Name", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Parts List Paths", InventorEquationTableGroupId, rscMgr.GetString("PartsListPaths"), "Parts List Paths", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User1", InventorEquationTableGroupId, rscMgr.GetString("User1"), "User1", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User2", InventorEquationTableGroupId, rscMgr.GetString("User2"), "User2", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User3", InventorEquationTableGroupId, rscMgr.GetString("User3"), "User3", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User4", InventorEquationTableGroupId, rscMgr.GetString("User4"), "User4", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User5", InventorEquationTableGroupId, rscMgr.GetString("User5"), "User5", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User6", InventorEquationTableGroupId, rscMgr.GetString("User6"), "User6", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User7", InventorEquationTableGroupId, rscMgr.GetString("User7"), "User7", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("User8", InventorEquationTableGroupId, rscMgr.GetString("User8"), "User8", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Vendor ID", InventorEquationTableGroupId, rscMgr.GetString("VendorID"), "Vendor ID", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Vendor Part Number", InventorEquationTableGroupId, rscMgr.GetString("VendorPartNumber"), "Vendor Part Number", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 3);

            // Inventor File Properties
            indexedAttr = PropertyDefinitions.AddPropertyDef("ComponentName", InventorEquationTableGroupId, rscMgr.GetString("ComponentName"), "ComponentName", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            // Every entry in this block receives (3, 1). All of them use the same group Guid as
            // the two blocks before it.
            indexedAttr = PropertyDefinitions.AddPropertyDef("CatalogNumber", InventorEquationTableGroupId, rscMgr.GetString("CatalogNumber"), "CatalogNumber", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Query2", InventorEquationTableGroupId, rscMgr.GetString("Query2"), "Query2", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Query3", InventorEquationTableGroupId, rscMgr.GetString("Query3"), "Query3", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Miscellaneous1", InventorEquationTableGroupId, rscMgr.GetString("Miscellaneous1"), "Miscellaneous1", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Miscellaneous2", InventorEquationTableGroupId, rscMgr.GetString("Miscellaneous2"), "Miscellaneous2", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("ComponentType", InventorEquationTableGroupId, rscMgr.GetString("ComponentType"), "ComponentType", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);

            // Inventor component properties
            indexedAttr = PropertyDefinitions.AddPropertyDef("2", InventorComponentProperties, rscMgr.GetString("Number"), "Number", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            // The component-property group starts here. Number, SheetSize and UnitWeight follow
            // the SingleFile pattern with (3, 1).
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("3", InventorComponentProperties, rscMgr.GetString("SheetSize"), "SheetSize", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            indexedAttr = PropertyDefinitions.AddPropertyDef("4", InventorComponentProperties, rscMgr.GetString("UnitWeight"), "UnitWeight", "float", EntityClass.SingleFile, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDefAttribute(indexedAttr, 3, 1);
            // These four entries receive no attribute call, and their friendly names are literals
            // rather than resource lookups. The last three are registered for EntityClass.BomRow
            // instead of a file class.
            indexedAttr = PropertyDefinitions.AddPropertyDef("5", InventorComponentProperties, "Secondary Component Identity", "SecondaryComponentIdentity", "nvarchar", EntityClass.SingleFile, PropertyDefSource.Original);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Tag", InventorComponentProperties, "Tag", "Tag", "nvarchar", EntityClass.BomRow, PropertyDefSource.Original);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Location", InventorComponentProperties, "Location", "Location", "nvarchar", EntityClass.BomRow, PropertyDefSource.Original);
            indexedAttr = PropertyDefinitions.AddPropertyDef("Installation", InventorComponentProperties, "Installation", "Installation", "nvarchar", EntityClass.BomRow, PropertyDefSource.Original);


            // Now dynamic properties (on Iteration)
            PropertyDefinitions.AddPropertyDef("2", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocTitle"), "DocTitle", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            // The dynamic block starting just above registers IteratedItem definitions. Several of
            // them reuse an id and group already added for EntityClass.SingleFile, for example "2"
            // in the Word95SummaryInfoPropGroupId group, with column DocTitle here and Title
            // there. No attribute rows are added for any entry in these IteratedItem blocks.
            PropertyDefinitions.AddPropertyDef("3", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocSubject"), "DocSubject", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("4", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocAuthor"), "DocAuthor", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("5", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocKeywords"), "DocKeywords", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("6", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocComments"), "DocComments", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            // Ids 7, 8 and 10 to 19 in this group exist only as IteratedItem definitions. The
            // SingleFile set above uses only 2 to 6 and 9.
            PropertyDefinitions.AddPropertyDef("7", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocTemplate"), "DocTemplate", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("8", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocLastAuthor"), "DocLastAuthor", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("9", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocRevNumber"), "DocRevNumber", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("10", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocEditTime"), "DocEditTime", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("11", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocLastPrinted"), "DocLastPrinted", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("12", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocCreatedTm"), "DocCreatedTm", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("13", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocLastSavedTm"), "DocLastSavedTm", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("14", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocPageCount"), "DocPageCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("15", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocWordCount"), "DocWordCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("16", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocCharCount"), "DocCharCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            // DocThumbnail is typed "image". It is one of two image-typed definitions here, the
            // other being PartIcon at the end of the method.
            PropertyDefinitions.AddPropertyDef("17", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocThumbnail"), "DocThumbnail", "image", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("18", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocAppName"), "DocAppName", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("19", Word95SummaryInfoPropGroupId, rscMgr.GetString("DocSecurity"), "DocSecurity", "int", EntityClass.IteratedItem, PropertyDefSource.Original);

            // This second group skips ids 12 and 13. It defines two bit-typed entries, DocScale
            // and DocLinksDirty, alongside int counters and nvarchar text.
            PropertyDefinitions.AddPropertyDef("2", DocPropGroupId, rscMgr.GetString("DocCategory"), "DocCategory", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("3", DocPropGroupId, rscMgr.GetString("DocPresFormat"), "DocPresFormat", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("4", DocPropGroupId, rscMgr.GetString("DocByteCount"), "DocByteCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("5", DocPropGroupId, rscMgr.GetString("DocLineCount"), "DocLineCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("6", DocPropGroupId, rscMgr.GetString("DocParaCount"), "DocParaCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("7", DocPropGroupId, rscMgr.GetString("DocSlideCount"), "DocSlideCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("8", DocPropGroupId, rscMgr.GetString("DocNoteCount"), "DocNoteCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("9", DocPropGroupId, rscMgr.GetString("DocHiddenCount"), "DocHiddenCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("10", DocPropGroupId, rscMgr.GetString("DocMMClipCount"), "DocMMClipCount", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("11", DocPropGroupId, rscMgr.GetString("DocScale"), "DocScale", "bit", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("14", DocPropGroupId, rscMgr.GetString("DocManager"), "DocManager", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("15", DocPropGroupId, rscMgr.GetString("DocCompany"), "DocCompany", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("16", DocPropGroupId, rscMgr.GetString("DocLinksDirty"), "DocLinksDirty", "bit", EntityClass.IteratedItem, PropertyDefSource.Original);

            // The image group is used only here, for ten IteratedItem entries with ids 2 to 11.
            // All are nvarchar except MediaStatus (int) and MediaProduction (datetime).
            PropertyDefinitions.AddPropertyDef("2", ImagePropGroupId, rscMgr.GetString("MediaEditor"), "MediaEditor", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("3", ImagePropGroupId, rscMgr.GetString("MediaSupplier"), "MediaSupplier", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("4", ImagePropGroupId, rscMgr.GetString("MediaSource"), "MediaSource", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("5", ImagePropGroupId, rscMgr.GetString("MediaSequence_no"), "MediaSequence_no", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("6", ImagePropGroupId, rscMgr.GetString("MediaProject"), "MediaProject", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("7", ImagePropGroupId, rscMgr.GetString("MediaStatus"), "MediaStatus", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("8", ImagePropGroupId, rscMgr.GetString("MediaOwner"), "MediaOwner", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("9", ImagePropGroupId, rscMgr.GetString("MediaRating"), "MediaRating", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("10", ImagePropGroupId, rscMgr.GetString("MediaProduction"), "MediaProduction", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("11", ImagePropGroupId, rscMgr.GetString("MediaCopyright"), "MediaCopyright", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);

            // This is the only place InventorFilePropertiesGroupId is used.
            PropertyDefinitions.AddPropertyDef("Doc Type", InventorFilePropertiesGroupId, rscMgr.GetString("DocType"), "DocType", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    // From here the id string is the spaced name ("Checked By") while the column drops the
		    // spaces (CheckedBy). The exception is "Stock Number", whose column keeps its space.
		    PropertyDefinitions.AddPropertyDef("Authority", InventorEquationTableGroupId, rscMgr.GetString("Authority"), "Authority", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Catalog Web Link", InventorEquationTableGroupId, rscMgr.GetString("CatalogWebLink"), "CatalogWebLink", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Checked By", InventorEquationTableGroupId, rscMgr.GetString("CheckedBy"), "CheckedBy", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Cost Center", InventorEquationTableGroupId, rscMgr.GetString("CostCenter"), "CostCenter", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Creation Date", InventorEquationTableGroupId, rscMgr.GetString("CreationDate"), "CreationDate", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Date Checked", InventorEquationTableGroupId, rscMgr.GetString("DateChecked"), "DateChecked", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Description", InventorEquationTableGroupId, rscMgr.GetString("Description"), "Description", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Design Status", InventorEquationTableGroupId, rscMgr.GetString("DesignStatus"), "DesignStatus", "int", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Designer", InventorEquationTableGroupId, rscMgr.GetString("Designer"), "Designer", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    // Three entries in this block, plus the two that follow it, are typed
		    // uniqueidentifier. In SQL Server that type holds a Guid.
		    PropertyDefinitions.AddPropertyDef("Document SubType", InventorEquationTableGroupId, rscMgr.GetString("DocumentSubType"), "DocumentSubType", "uniqueidentifier", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Document SubType Name", InventorEquationTableGroupId, rscMgr.GetString("DocumentSubTypeName"), "DocumentSubTypeName", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Engineer", InventorEquationTableGroupId, rscMgr.GetString("Engineer"), "Engineer", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Engr Approved By", InventorEquationTableGroupId, rscMgr.GetString("EngrApprovedBy"), "EngrApprovedBy", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("Engr Date Approved", InventorEquationTableGroupId, rscMgr.GetString("EngrDateApproved"), "EngrDateApproved", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
		    PropertyDefinitions.AddPropertyDef("External Property Revision Id", InventorEquationTableGroupId, rscMgr.GetString("ExternalPropertyRevisionId"), "ExternalPropertyRevisionId", "uniqueidentifier", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Manufacturer", InventorEquationTableGroupId, rscMgr.GetString("Manufacturer"), "Manufacturer", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Material", InventorEquationTableGroupId, rscMgr.GetString("Material"), "Material", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Mfg Approved By", InventorEquationTableGroupId, rscMgr.GetString("MfgApprovedBy"), "MfgApprovedBy", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Mfg Date Approved", InventorEquationTableGroupId, rscMgr.GetString("MfgDateApproved"), "MfgDateApproved", "datetime", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Part Number", InventorEquationTableGroupId, rscMgr.GetString("PartNumber"), "PartNumber", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Part Property Revision Id", InventorEquationTableGroupId, rscMgr.GetString("PartPropertyRevisionId"), "PartPropertyRevisionId", "uniqueidentifier", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Project", InventorEquationTableGroupId, rscMgr.GetString("Project"), "Project", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Standards Organization", InventorEquationTableGroupId, rscMgr.GetString("StandardsOrganization"), "StandardsOrganization", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("User Status", InventorEquationTableGroupId, rscMgr.GetString("UserStatus"), "UserStatus", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Vendor", InventorEquationTableGroupId, rscMgr.GetString("Vendor"), "Vendor", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Stock Number", InventorEquationTableGroupId, rscMgr.GetString("StockNumber"), "Stock Number", "nvarchar", EntityClass.IteratedItem, PropertyDefSource.Original);
            // Revision Id and Database Id are the only entries placed in the group held by
            // InventorFileProperties108GroupId.
            PropertyDefinitions.AddPropertyDef("Revision Id", InventorFileProperties108GroupId, rscMgr.GetString("RevisionId"), "RevisionId", "uniqueidentifier", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Database Id", InventorFileProperties108GroupId, rscMgr.GetString("DatabaseId"), "DatabaseId", "uniqueidentifier", EntityClass.IteratedItem, PropertyDefSource.Original);
            PropertyDefinitions.AddPropertyDef("Part Icon", InventorEquationTableGroupId, rscMgr.GetString("PartIcon"), "PartIcon", "image", EntityClass.IteratedItem, PropertyDefSource.Original);
		}

		/// <summary>
		/// Creates the two vault roles and grants system permissions to them and to the existing
		/// Administrator role. Three grant levels result. The consumer role gets only FolderRead,
		/// FileRead and LabelRead among the folder, file and label permissions, plus the two user
		/// permissions. The editor role gets most create and edit permissions. Administrator alone
		/// gets the unconditional, purge, lock, update, property-admin and AdminVault permissions.
		/// </summary>
		private void InitializeRolesAndPermissions()
		{
			System.Resources.ResourceManager rscMgr = new System.Resources.ResourceManager("Connectivity.Document.DataAccess.UserRolePermissionResources", 
                                                                                           System.Reflection.Assembly.GetCallingAssembly());
			// Both lookups dereference .Id directly, so the Administrator role and the Guest user
			// must already be found by system name when this runs.
			long adminRole = Roles.GetRoleBySystemName("Administrator").Id;
			long guestUser = Users.GetUserBySystemName("Guest").Id;

            // AddRole returns the new role's id. That id is then passed in the role lists of the
            // AddPermission calls below.
            long vaultEditorRole = Roles.AddRole(rscMgr.GetString("VaultEditorRole"), VAULTEDITOR_ROLE_SYS_NAME, rscMgr.GetString("VaultEditorRoleDesc"));
			long vaultConsumerRole = Roles.AddRole(rscMgr.GetString("VaultConsumerRole"), VAULTCONSUMER_ROLE_SYS_NAME, rscMgr.GetString("VaultConsumerRoleDesc"));
			// This two-id overload takes the Guest user id and the new consumer role id. It is the
			// only user-to-role assignment made here.
			Roles.AddRole(guestUser, vaultConsumerRole);

			//add Vault System Permissions
			// AddPermission(systemPermissionID, friendlyName, roles)
			Roles.AddPermission(SystemPermission.FolderCreate, rscMgr.GetString("FolderCreate"), adminRole, vaultEditorRole);
			// Every role id after the friendly name receives the permission, so the argument count
			// decides the grant. FolderCreate, FolderDelete, FolderRename and FolderCopy go to
			// admin and editor only.
			Roles.AddPermission(SystemPermission.FolderDelete, rscMgr.GetString("FolderDelete"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FolderRead, rscMgr.GetString("FolderRead"), adminRole, vaultEditorRole, vaultConsumerRole);
			Roles.AddPermission(SystemPermission.FolderRename, rscMgr.GetString("FolderRename"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FolderCopy, rscMgr.GetString("FolderCopy"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileCreate, rscMgr.GetString("FileCreate"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileRead, rscMgr.GetString("FileRead"), adminRole, vaultEditorRole, vaultConsumerRole);
			Roles.AddPermission(SystemPermission.FileRename, rscMgr.GetString("FileRename"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileAttachEdit, rscMgr.GetString("FileAttachEdit"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileCheckIn, rscMgr.GetString("FileCheckIn"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileCheckOut, rscMgr.GetString("FileCheckOut"), adminRole, vaultEditorRole);
			// Undoing check-outs for all users is admin-only. The next line gives editors only the
			// current-user variant.
			Roles.AddPermission(SystemPermission.FileUndoCheckOutAllUsers, rscMgr.GetString("FileUndoCheckOutAllUsers"), adminRole);
			Roles.AddPermission(SystemPermission.FileUndoCheckOutCurrentUser, rscMgr.GetString("FileUndoCheckOutCurrentUser"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileDeleteConditional, rscMgr.GetString("FileDeleteConditional"), adminRole, vaultEditorRole);
			// Deletion is split the same way: editors get FileDeleteConditional, and only admin
			// gets FileDeleteUnconditional.
			Roles.AddPermission(SystemPermission.FileDeleteUnconditional, rscMgr.GetString("FileDeleteUnconditional"), adminRole);
			Roles.AddPermission(SystemPermission.FileCopy, rscMgr.GetString("FileCopy"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.FileMove, rscMgr.GetString("FileMove"), adminRole, vaultEditorRole);
			// FileUpdate and FileLock are granted to admin alone, while FileStatusOverride on the
			// following line also goes to the editor role.
			Roles.AddPermission(SystemPermission.FileUpdate, rscMgr.GetString("FileUpdate"), adminRole);
            Roles.AddPermission(SystemPermission.FileLock, rscMgr.GetString("FileLock"), adminRole);
			Roles.AddPermission(SystemPermission.FileStatusOverride, rscMgr.GetString("FileStatusOverride"), adminRole, vaultEditorRole);
			// All three purge permissions (run, set options, get options) are admin-only.
			Roles.AddPermission(SystemPermission.PurgeFiles, rscMgr.GetString("PurgeFiles"), adminRole);
			Roles.AddPermission(SystemPermission.PurgeSetOptions, rscMgr.GetString("PurgeSetOptions"), adminRole);
			Roles.AddPermission(SystemPermission.PurgeGetOptions, rscMgr.GetString("PurgeGetOptions"), adminRole);
			Roles.AddPermission(SystemPermission.LabelRead, rscMgr.GetString("LabelRead"), adminRole, vaultEditorRole, vaultConsumerRole);
			Roles.AddPermission(SystemPermission.LabelCreate, rscMgr.GetString("LabelCreate"), adminRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.LabelDelete, rscMgr.GetString("LabelDelete"), adminRole, vaultEditorRole);
			// AdminVault is granted to adminRole only, and with no label.
			Roles.AddPermission(SystemPermission.AdminVault, null, adminRole);
			// UserUpdate and UserRead are the only permissions besides the three read permissions
			// that the consumer role receives. Here the role ids are listed in a different order,
			// consumer before editor.
			Roles.AddPermission(SystemPermission.UserUpdate, rscMgr.GetString("UserUpdate"), adminRole, vaultConsumerRole, vaultEditorRole);
			Roles.AddPermission(SystemPermission.UserRead, rscMgr.GetString("UserRead"), adminRole, vaultConsumerRole, vaultEditorRole);
			// Property definition editing and index rebuilding stay with admin alone.
			Roles.AddPermission(SystemPermission.PropertiesEdit, rscMgr.GetString("PropertiesEdit"), adminRole);
			Roles.AddPermission(SystemPermission.PropertiesRebuildIndex, rscMgr.GetString("PropertiesRebuildIndex"), adminRole);
		}

        // Adds each industry standard unit of measure to the vault.
        private void InitializeUnitOfMeasures()
        {
            // Creates five base units and then units derived from them. Each derived unit passes
            // the UofMID of its base and a factor equal to how many of the new unit make one base
            // unit. For example, 10 mm per cm and 1/2.54 ≈ 0.3937 in per cm. Base units pass
            // factor 1 and 0 as the base id.
            System.Resources.ResourceManager rscMgr = new System.Resources.ResourceManager("Connectivity.Document.DataAccess.UnitOfMeasureResources",
                System.Reflection.Assembly.GetCallingAssembly());

            // The returned UnitOfMeasure objects are kept only for their UofMID, which the derived
            // units below need. For that reason these five calls must come first. The variable
            // named volume holds the Each unit.
            UnitOfMeasure volume = Files.CreateUnitOfMeasure(rscMgr.GetString("Each"), rscMgr.GetString("ea"), 1.0F, 0, true);
            UnitOfMeasure mass = Files.CreateUnitOfMeasure(rscMgr.GetString("Gram"), rscMgr.GetString("g"), 1.0F, 0, true);
            UnitOfMeasure length = Files.CreateUnitOfMeasure(rscMgr.GetString("Centimeter"), rscMgr.GetString("cm"), 1.0F, 0, true);
            UnitOfMeasure fluid = Files.CreateUnitOfMeasure(rscMgr.GetString("Milliliter"), rscMgr.GetString("ml"), 1.0F, 0, true);
            UnitOfMeasure area = Files.CreateUnitOfMeasure(rscMgr.GetString("SquareCentimeter"), rscMgr.GetString("sqcm"), 1.0F, 0, true);

            // Factor 1/12 means one Each is 1/12 of a Box, so a Box counts 12 Each.
            Files.CreateUnitOfMeasure(rscMgr.GetString("Box"), rscMgr.GetString("bx"), 1.0F / 12, volume.UofMID, true);
            // One gram is 1000 mg, so the factor is 1000. The float literal 1000.000F is the same
            // value as 1000F.
            Files.CreateUnitOfMeasure(rscMgr.GetString("Milligram"), rscMgr.GetString("mg"), 1000.000F, mass.UofMID, true);
            // The imperial mass factors are reciprocals of grams per unit. One gram is 1/28.349523
            // ≈ 0.03527 oz and 1/453.59237 ≈ 0.0022046 lb. They are computed in single-precision
            // float, so about seven significant digits are kept.
            Files.CreateUnitOfMeasure(rscMgr.GetString("Ounce"), rscMgr.GetString("oz"), 1.0F / 28.349523F, mass.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Pound"), rscMgr.GetString("lb"), 1.0F / 453.59237F, mass.UofMID, true);
            // Relative to the centimeter base: 10 mm, 1/100 = 0.01 m, 1/2.54 in, 1/30.48 ft and
            // 1/91.44 yd each equal one centimeter.
            Files.CreateUnitOfMeasure(rscMgr.GetString("Millimeter"), rscMgr.GetString("mm"), 10.0F, length.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Meter"), rscMgr.GetString("m"), 1.0F / 100, length.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Inch"), rscMgr.GetString("in"), 1.0F / 2.54F, length.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Foot"), rscMgr.GetString("ft"), 1.0F / 30.48F, length.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Yard"), rscMgr.GetString("yd"), 1.0F / 91.44F, length.UofMID, true);
            // Fluid units are relative to one milliliter. It is 1/1000 l, 1/29.573530 liquid
            // ounce, 1/946.35293 quart and 1/3785.4117 gallon. The resource key "Liquid Ounce"
            // contains a space, unlike the other keys here.
            Files.CreateUnitOfMeasure(rscMgr.GetString("Liter"), rscMgr.GetString("l"), 1.0F / 1000, fluid.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Liquid Ounce"), rscMgr.GetString("lqd oz"), 1.0F / 29.573530F, fluid.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Quart"), rscMgr.GetString("qt"), 1.0F / 946.35293F, fluid.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("Gallon"), rscMgr.GetString("gal"), 1.0F / 3785.4117F, fluid.UofMID, true);
            // Area factors are relative to one square centimeter, which is 1/6.4516 ≈ 0.155 square
            // inch and 1/929.0304 square foot.
            Files.CreateUnitOfMeasure(rscMgr.GetString("SquareInch"), rscMgr.GetString("sqin"), 1.0F / 6.4516F, area.UofMID, true);
            Files.CreateUnitOfMeasure(rscMgr.GetString("SquareFoot"), rscMgr.GetString("sqft"), 1F / 929.0304F, area.UofMID, true);
            // One square centimeter is 0.0001 square meter. That factor is written as a literal
            // instead of 1/10000.
            Files.CreateUnitOfMeasure(rscMgr.GetString("SquareMeter"), rscMgr.GetString("sqm"), 0.0001F, area.UofMID, true);
        }
        
        /// <summary>
        /// Adds seven BOM structure names as literal strings, not resource lookups, so they are the
        /// same in every culture. They are added in the order shown.
        /// </summary>
        private void InitializeBOMStructures()
        {
            Files.AddBOMStructure("Default");
            Files.AddBOMStructure("Normal");
            Files.AddBOMStructure("Phantom");
            Files.AddBOMStructure("Reference");
            Files.AddBOMStructure("Purchased");
            Files.AddBOMStructure("Inseperable");
            Files.AddBOMStructure("DynamicPhantom");
        }
        
        /// <summary>
        /// Seeds the filter-config knowledge options in master data. On a first run, a null
        /// FilterConfig lookup causes both FilterConfig and FilterConfigDate to be written. On
        /// later runs FilterConfig already exists, so only a null or empty FilterConfigDate is
        /// filled and an existing date is left alone.
        /// </summary>
        private void InitializeMasterKnowledgeOptions()
		{
			// Used only in the else branch, where FilterConfig already exists.
			string strtempDate;

			// check if the filter config has been initiazed
			if (KnowledgeMasters.GetKnowledgeOption("DesignService.FilterConfig") == null)
			{
				// Initialize the Filter config knowledge and date
				KnowledgeMasters.SetKnowledgeOption("DesignService.FilterConfig", "");
                // FilterConfig is stored as an empty string, which is not null, so a later run of
                // this method takes the else branch. The date is DateTime.MinValue converted to
                // UTC and turned into text with the current culture's default format, since
                // ToString() is called without a format.
                KnowledgeMasters.SetKnowledgeOption("DesignService.FilterConfigDate", DateTime.MinValue.ToUniversalTime().ToString());
			}
			else
			{
				strtempDate = KnowledgeMasters.GetKnowledgeOption("DesignService.FilterConfigDate");
				if ((strtempDate == null) || (strtempDate == String.Empty))
				{
					// The replacement value is one day after DateTime.MinValue, converted and
					// formatted the same way. It differs from the value written on the first run.
					KnowledgeMasters.SetKnowledgeOption("DesignService.FilterConfigDate", DateTime.MinValue.AddDays(1).ToUniversalTime().ToString());
				}
			}
		}

		/// <summary>
		/// Builds the query knowledge used to resolve intrinsic properties, then adds three folder
		/// containment relationships and the searchable setup for IteratedItem. Each
		/// AddQueryKnowledge call passes a table name or SELECT text, a key column, a previously
		/// returned knowledge id (null for the root) and a column on that parent. The returned id
		/// becomes a parent for later rows, so a row can only be added after its parent.
		/// </summary>
		private void InitializeCoreKnowledge()
		{
			// Core column name definitions
			long entityID = QueryKnowledge.AddQueryKnowledge(EntityTable, null, null, null);
			// Iteration hangs off Entity: its IterationID pairs with the parent's EntityId.
			long iterationID = QueryKnowledge.AddQueryKnowledge(IterationTable, "IterationID", entityID, "EntityId");
			// Master is linked through Iteration's MasterId rather than directly to Entity, so the
			// chain is Entity, Iteration, Master.
			long masterID = QueryKnowledge.AddQueryKnowledge(MasterTable, "MasterId", iterationID, "MasterId");
			// v_User is attached to Entity by CreateUserID. This row is what intrinsic -10 reads
			// its UserGroupName from.
			long userID = QueryKnowledge.AddQueryKnowledge(UserTable, "UserGroupID", entityID, "CreateUserID");
			// FileIteration hangs off Iteration and FileMaster off Master. Several later rows use
			// these two as parents.
			long fileIterationID = QueryKnowledge.AddQueryKnowledge(FileIterationTable, "FileIterationId", iterationID, "IterationID");
			long fileMasterID = QueryKnowledge.AddQueryKnowledge(FileMasterTable, "FileMasterId", masterID, "MasterId");
			// The MaxIterTable query is attached to Entity by EntityId, giving every iteration its
			// master's highest number for intrinsic -22.
			long iterationinfoID = QueryKnowledge.AddQueryKnowledge(MaxIterTable, "IterationID", entityID, "EntityId");
			long itemlinkID;
			// The item-link source is chosen once, at install time, according to whether
			// ProductFactory.IsSupported reports the named product. Both choices expose
			// FileIterationId and ItemLinked, so the -33 mapping below works with either.
			if (ProductFactory.IsSupported("Autodesk.Productstream"))
			{
				itemlinkID = QueryKnowledge.AddQueryKnowledge(ItemLinkTable_ps, "FileIterationId", fileIterationID, "FileIterationId");
			}
			else
			{
				itemlinkID = QueryKnowledge.AddQueryKnowledge(ItemLinkTable_vault, "FileIterationId", fileIterationID, "FileIterationId");
			}
			// Status and classification rows hang off FileMaster by FileMasterId. Their queries
			// only join to attribute rows of definitions -45 and -46, which InitializePropertyDefs
			// has already added.
			long fileStatusID = QueryKnowledge.AddQueryKnowledge(FileStatusTable, "FileMasterId", fileMasterID, "FileMasterId");
			long fileClassificationID = QueryKnowledge.AddQueryKnowledge(FileClassificationTable, "FileMasterId", fileMasterID, "FileMasterId");
			// The attachment count hangs off FileIteration, while the checkout-user row on the
			// next line attaches straight to Entity.
			long attachmentsID = QueryKnowledge.AddQueryKnowledge(NumAttachmentsTable, "FileIterationId", fileIterationID, "FileIterationId");
			long checkoutNAmeID = QueryKnowledge.AddQueryKnowledge(CheckoutUserTable, "EntityId", entityID, "EntityId");

			// KnowledgeValue to Intrinsic Mapping
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-10, userID, "UserGroupName");
			// Each mapping ties one intrinsic definition id to a knowledge row and a column of
			// that row's query. For example, -10 above reads UserGroupName from the v_User row,
			// and -11 reads CreateDate from Entity.
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-11, entityID, "CreateDate");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-20, iterationID, "IterationNumber");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-21, iterationID, "Comment");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-22, iterationinfoID, "MaxIteration");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-30, fileIterationID, "FileName");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-31, fileIterationID, "CheckinDate");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-32, fileIterationID, "ModDate");
			// itemlinkID holds whichever item-link row the branch above added. A vault without the
			// product therefore shows ItemLinked as 0 for every file iteration.
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-33, itemlinkID, "ItemLinked");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-40, fileMasterID, "CheckoutLocalSpec");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-41, fileMasterID, "CheckoutMachine");
			// -42 reads the CheckedOutUserName column produced by CheckoutUserTable. That column
			// is an empty string unless CheckedOut is 1.
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-42, checkoutNAmeID, "CheckedOutUserName");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-43, fileMasterID, "Locked");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-44, fileMasterID, "Hidden");
			// These two read the text value (AttrVal) of the matching attribute row, not the
			// number stored on FileMaster.
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-45, fileStatusID, "FileStatus");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-46, fileClassificationID, "FileClassification");
			IntrinsicPropertyMap.AddIntrinsicPropertyMap(-50, attachmentsID, "NumAttachments");

			// Add out of the box Relationships
			Relationships.AddRelationshipClass("FolderFileMasterContainment", RelationshipType.Containment,
				EntityClass.FolderItemCollection, EntityClass.MasterItem, "SELECT FromId AS ParentEntityID, ToId AS ChildEntityID FROM Association WHERE EntityClassId=" + (int)EntityClass.FolderCollection);
			// A folder contains every iteration of each master it holds. The join on MasterID
			// yields one child row per iteration; for example, a master with three iterations
			// gives three rows for the same folder.
			Relationships.AddRelationshipClass("FolderFileIterationContainment", RelationshipType.Containment,
				EntityClass.FolderItemCollection, EntityClass.IteratedItem, "SELECT ascn.FromId AS ParentEntityID, it.IterationID AS ChildEntityID FROM Association ascn " +
				"INNER JOIN Iteration it ON it.MasterID=ascn.ToId " +
				"WHERE ascn.EntityClassId=" + (int)EntityClass.FolderCollection);
			// Folder nesting is read from the same Association table, distinguished only by the
			// FolderFolderCollection entity class id.
			Relationships.AddRelationshipClass("FolderFolderContainment", RelationshipType.Containment,
				EntityClass.FolderItemCollection, EntityClass.FolderItemCollection, "SELECT FromId AS ParentEntityID, ToId AS ChildEntityID FROM Association WHERE EntityClassId=" + (int)EntityClass.FolderFolderCollection);

			// MasterTable search entity
			long? searchableTableWMasterId = null;
			// The searchable setup for IteratedItem passes no master knowledge id, since
			// searchableTableWMasterId stays null. It passes only a knowledge row that yields each
			// master's TipIterationID, attached to Entity by EntityId.
			long? searchableTableWTipIterId = QueryKnowledge.AddQueryKnowledge("SELECT TipIterationID FROM Master", "TipIterationID", entityID, "EntityId");
			SearchableEntityClass.AddSearchableEntityClass(EntityClass.IteratedItem, searchableTableWMasterId, searchableTableWTipIterId);
		}

		#endregion

		/// <summary>
		/// These strings are used as the first argument to AddQueryKnowledge: a plain table or view
		/// name, or a full SELECT whose output columns match the key and mapped column names used
		/// in InitializeCoreKnowledge.
		/// </summary>
		private static string EntityTable = "Entity";
		private static string IterationTable = "Iteration";
		private static string MasterTable = "Master";
		/// <summary>
		/// v_User is a view name and supplies UserGroupID and UserGroupName; CheckoutUserTable
		/// joins the same view.
		/// </summary>
		private static string UserTable = "v_User";
		private static string FileIterationTable = "FileIteration";
		private static string FileMasterTable = "FileMaster";
		/// <summary>
		/// Gives each iteration the highest iteration number of its master as MaxIteration.
		/// </summary>
		private static string MaxIterTable = "SELECT i.IterationID, mx.MaxIteration FROM dbo.Iteration i INNER JOIN (SELECT MasterID, MAX(IterationNumber) as MaxIteration FROM dbo.Iteration GROUP BY MasterID) mx ON mx.MasterID = i.MasterID";
		/// <summary>
		/// Marks a file iteration as linked when any iteration of the same master is linked. In the
		/// first branch, a component iteration that references that master's iteration is the
		/// target of an association whose class is in v_ItemAllComponentLinkClass and whose source
		/// is some master's TipCommittedIterationId. The second branch covers a direct association
		/// whose class is in v_ItemFileDesignDocumentationLinkClass. UNION drops duplicate
		/// (IterationId, 1) rows, so each file iteration matches at most once, and COALESCE turns
		/// no match into 0.
		/// </summary>
		private static string ItemLinkTable_ps = "SELECT fi.FileIterationId, CAST(COALESCE(a.flag,0) AS BIT) AS ItemLinked " +
											"FROM dbo.FileIteration fi " +
											"LEFT OUTER JOIN " +
											"(" +
											"    SELECT i.IterationId, 1 as Flag " +
											"    FROM dbo.Iteration i " +
											"    INNER JOIN dbo.Iteration i2 ON i2.MasterID = i.MasterID " +
											"    INNER JOIN dbo.ComponentIteration ci ON ci.xrefID = i2.IterationID " +
											"    INNER JOIN dbo.Association a ON a.ToId = ci.ComponentIterationID " +
											"    INNER JOIN dbo.v_ItemAllComponentLinkClass c ON c.EntityClassID = a.EntityClassID " +
											"    INNER JOIN dbo.Master m ON m.TipCommittedIterationId = a.FromId " +
											"    UNION " +
											"    SELECT i.IterationId, 1 as Flag " +
											"    FROM dbo.Iteration i " +
											"    INNER JOIN dbo.Iteration i2 ON i2.MasterID = i.MasterID " +
											"    INNER JOIN dbo.Association a ON a.ToId = i2.IterationID " +
											"    INNER JOIN dbo.v_ItemFileDesignDocumentationLinkClass c ON c.EntityClassID = a.EntityClassID " +
											"    INNER JOIN dbo.Master m ON m.TipCommittedIterationId = a.FromId" +
											") a ON a.IterationId = fi.FileIterationId";
		/// <summary>
		/// Returns every file iteration with ItemLinked 0. It has the same two columns as
		/// ItemLinkTable_ps, so it can be swapped in for it.
		/// </summary>
		private static string ItemLinkTable_vault = "SELECT fi.FileIterationId, CAST(0 AS BIT) AS ItemLinked " +
													"FROM FileIteration fi";
		/// <summary>
		/// The INNER JOIN drops any file master whose FileStatus has no matching AttrValId among
		/// the -45 attribute rows, so such a file has no row here.
		/// </summary>
		private static string FileStatusTable = "SELECT fm.FileMasterId, CAST(pda.AttrVal AS nvarchar) AS FileStatus " +
												"FROM FileMaster fm " +
												"INNER JOIN PropertyDefAttr pda ON fm.FileStatus=pda.AttrValId " +
												"AND pda.PropertyDefId=-45";
		/// <summary>
		/// Same shape as FileStatusTable, but matched against the -46 attribute rows. A
		/// FileClassification value with no matching attribute row gives no row.
		/// </summary>
		private static string FileClassificationTable = "SELECT fm.FileMasterId, CAST(pda.AttrVal AS nvarchar) AS FileClassification " +
												"FROM FileMaster fm " +
												"INNER JOIN PropertyDefAttr pda ON fm.FileClassification=pda.AttrValId " +
												"AND pda.PropertyDefId=-46";
		/// <summary>
		/// Counts, for each file iteration, the associations whose class is in
		/// v_FileAttachmentClass and whose target iteration belongs to a file master with Hidden =
		/// 0. For example, three attachments with one hidden give 2. The LEFT OUTER JOIN with
		/// COALESCE gives 0 to iterations with none.
		/// </summary>
		private static string NumAttachmentsTable = "SELECT fi.FileIterationId, COALESCE(na.NumAttachments,0) AS NumAttachments " +
													"FROM FileIteration fi " +
													"LEFT OUTER JOIN " +
													"(" +
													    "    SELECT a.FromId AS FileIterationId, COUNT(a.ToId) AS NumAttachments " + 
													    "    FROM Association a " +
													    "    INNER JOIN v_FileAttachmentClass ec ON ec.EntityClassId=a.EntityClassId " +
								                        "    INNER JOIN Iteration ti ON a.ToId=ti.IterationId " +
								                        "    INNER JOIN FileMaster tfm ON ti.MasterId=tfm.FileMasterId AND tfm.Hidden=0 " +
													    "    GROUP BY a.FromId" +
													") na ON na.FileIterationId=fi.FileIterationId";
		/// <summary>
		/// Gives each entity whose iteration belongs to a file master the UserGroupName of its
		/// CreateUserID when CheckedOut is 1, and an empty string otherwise. Entities that do not
		/// reach a FileMaster through Iteration and Master produce no row.
		/// </summary>
		private static string CheckoutUserTable = "SELECT e.EntityId, " +
		                                            "CASE " +
		                                            "WHEN CheckedOut=1 THEN UserGroupName " +
		                                            "ELSE '' END AS CheckedOutUserName " +
                                                    "FROM Entity e " +
                                                    "INNER JOIN v_User ug ON ug.UserGroupID=e.CreateUserID " +
                                                    "INNER JOIN Iteration ei ON ei.IterationID=e.EntityId " +
                                                    "INNER JOIN Master m ON m.MasterID=ei.MasterID " +
                                                    "INNER JOIN FileMaster fm ON fm.FileMasterID=m.MasterID";
	}
}
