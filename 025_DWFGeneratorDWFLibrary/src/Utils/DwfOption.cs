/*
 * Five option classes, one per Inventor DWF publish category, derive from PublishOption; each
 * stamps a category ID string in its parameterless constructor and then gives every option it
 * exposes a default value. Each property is a plain pass-through to a field declared in the
 * PublishOption base, with no checks, so whatever a caller or XmlSerializer assigns is stored
 * unchanged. The XmlElement attributes with an unqualified form make XmlSerializer write each
 * option as a child element named after the property with no namespace prefix, and the
 * PublishModel value appears under its XmlEnum name. When that XML is read back, the serializer
 * runs the constructor first and then overwrites only the elements it finds, so options absent
 * from the XML keep the defaults set here. Within the 2D family and within the 3D family, each
 * later class repeats every option of the class before it and adds more, so a change to a shared
 * option has to be made in each class that declares it.
 */
using System.Xml.Schema;
using System.Xml.Serialization;

namespace DWFGenerator.DWFLibrary.Utils
{
    /// <summary>
    /// Control all possible 2D DWF publish options for Inventor R11
    /// </summary>
    public class InvR11DwfOption_2D : PublishOption
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public InvR11DwfOption_2D()
        {
            // Equals OptionCategoryID.DWF_OPTIONS_INVENTOR_R11DWF_2D, the shared prefix
            // DwfOptions.Inventor. followed by R11dwf.2D, but it is typed out here rather than
            // taken from that constant, so an edit to either spelling has to be copied to the
            // other.
            ID = @"DwfOptions.Inventor.R11dwf.2D";  // not localizable
            // Starts in Custom, held in memory as the enum member valued 0xF503 and written to XML
            // as Custom; the OptionName notes describe Custom as the mode that takes the option
            // values set one by one below.
            PublishMode = PublishModel.CustomDWFPublish;
            // AllSheets starts on and ShowExcludedSheets off; the two flags are stored
            // independently and nothing here makes one depend on the other.
            AllSheets = true;
            ShowExcludedSheets = false;
            // A default object leaves the 3D model out; the Include3DModel setter writes the field
            // m_bInclude3DMode.
            Include3DModel = false;
            PasswordProtect = false;
            // Protection starts off with an empty password; neither setter looks at the other, so
            // PasswordProtect can be set to true without any Password being set, and the pair is
            // kept exactly as given.
            Password = "";
            DisplayInViewer = false;
            // Measure and print both start true; together with AllSheets they are the only options
            // of this class that start true.
            EnableMeasure = true;
            EnablePrint = true;
        }

        /// <summary>
        /// PublishMode option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public PublishModel PublishMode 
        {
            // Returns the stored enum member; XmlSerializer writes it by its XmlEnum name, so the
            // default CustomDWFPublish appears in XML as Custom rather than as a number.
            get
            {
                return m_enumPublishMode;
            }
            // Any PublishModel value is accepted, including a number cast to the enum outside its
            // three declared members; such a value has no XmlEnum name, and XmlSerializer throws
            // when asked to write it.
            set
            {
                m_enumPublishMode = value;
            }
        }

        /// <summary>
        /// AllSheets option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool AllSheets
        {
            get
            {
                // XmlSerializer writes this bool as the text true or false and reads those
                // spellings back into the field.
                return m_bAllSheets;
            }
            set
            {
                m_bAllSheets = value;
            }
        }

        /// <summary>
        /// ShowExcludedSheets option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool ShowExcludedSheets
        {
            get
            {
                // Written as its own element whatever AllSheets holds; no option here is left out
                // of the XML because another option makes it moot.
                return m_bShowExcludedSheets;
            }
            set
            {
                m_bShowExcludedSheets = value;
            }
        }

        /// <summary>
        /// Include3DModel option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool Include3DModel
        {
            // The element name comes from the property, not the field, because the XmlElement
            // attribute gives no ElementName; renaming this property changes the XML, while
            // renaming m_bInclude3DMode does not.
            get
            {
                return m_bInclude3DMode;
            }
            set
            {
                m_bInclude3DMode = value;
            }
        }

        /// <summary>
        /// PasswordProtect option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool PasswordProtect
        {
            get
            {
                return m_bPasswordProtect;
            }
            set
            {
                m_bPasswordProtect = value;
            }
        }

        /// <summary>
        /// Password option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string Password
        {
            get
            {
                // Returns whatever was last stored; the constructor starts it as an empty string,
                // and a null can only come from a null assignment through the setter.
                return m_strPassword;
            }
            set
            {
                // Null is stored as given; XmlSerializer leaves a null string out of its output,
                // so reading that XML back yields the constructor's empty string rather than null.
                m_strPassword = value;
            }
        }

        /// <summary>
        /// DisplayInViewer option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool DisplayInViewer
        {
            get
            {
                return m_bDisplayInViewer;
            }
            set
            {
                m_bDisplayInViewer = value;
            }
        }

        /// <summary>
        /// EnableMeasure option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMeasure
        {
            get
            {
                return m_bEnableMeasure;
            }
            set
            {
                m_bEnableMeasure = value;
            }
        }

        /// <summary>
        /// EnablePrint option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnablePrint
        {
            get
            {
                return m_bEnablePrint;
            }
            set
            {
                // Like each of the nine options of this class, EnablePrint has its own base field,
                // property and constructor default; a new option follows the same three steps.
                m_bEnablePrint = value;
            }
        }

    }

    /// <summary>
    /// Control all DWF 2D options
    /// </summary>
    public class InvR2008Option_2D : PublishOption
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public InvR2008Option_2D()
        {
            // Same spelling as OptionCategoryID.DWF_OPTIONS_INVENTOR_R2008_2D; the R2008 segment
            // is what separates this category from the R11dwf 2D one.
            ID = @"DwfOptions.Inventor.R2008.2D";
            // The first nine defaults match the R11dwf 2D class value for value, so both 2D
            // categories start alike apart from the three options that follow.
            PublishMode = PublishModel.CustomDWFPublish;
            AllSheets = true;
            ShowExcludedSheets = false;
            Include3DModel = false;
            PasswordProtect = false;
            Password = "";
            DisplayInViewer = false;
            EnableMeasure = true;
            EnablePrint = true;
            // Options this class adds over R11dwf 2D: blank properties start excluded, while
            // markups and markup editing start enabled.
            IncludeBlankProperties = false;
            EnableMarkUps = true;
            EnableMarkUpEdit = true;
        }

        /// <summary>
        /// PublishMode option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public PublishModel PublishMode
        {
            get
            {
                // Reads the same base field m_enumPublishMode that every class here reads through
                // its own PublishMode property, each with its own copy of the XmlElement
                // attribute.
                return m_enumPublishMode;
            }
            set
            {
                m_enumPublishMode = value;
            }
        }

        /// <summary>
        /// AllSheets option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool AllSheets
        {
            get
            {
                return m_bAllSheets;
            }
            set
            {
                m_bAllSheets = value;
            }
        }

        /// <summary>
        /// ShowExcludedSheets option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool ShowExcludedSheets
        {
            get
            {
                return m_bShowExcludedSheets;
            }
            set
            {
                m_bShowExcludedSheets = value;
            }
        }

        /// <summary>
        /// Include3DModel option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool Include3DModel
        {
            get
            {
                return m_bInclude3DMode;
            }
            set
            {
                m_bInclude3DMode = value;
            }
        }

        /// <summary>
        /// PasswordProtect option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool PasswordProtect
        {
            get
            {
                return m_bPasswordProtect;
            }
            set
            {
                // Stores the flag alone; Password keeps whatever value it had, so turning
                // protection off does not clear a password set earlier.
                m_bPasswordProtect = value;
            }
        }

        /// <summary>
        /// Password option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string Password
        {
            get
            {
                return m_strPassword;
            }
            set
            {
                // The string is kept exactly as it arrives, with no trimming, length limit or
                // check on its characters.
                m_strPassword = value;
            }
        }

        /// <summary>
        /// DisplayInViewer option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool DisplayInViewer
        {
            get
            {
                return m_bDisplayInViewer;
            }
            set
            {
                m_bDisplayInViewer = value;
            }
        }

        /// <summary>
        /// EnableMeasure option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMeasure
        {
            get
            {
                return m_bEnableMeasure;
            }
            set
            {
                m_bEnableMeasure = value;
            }
        }

        /// <summary>
        /// EnablePrint option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnablePrint
        {
            get
            {
                return m_bEnablePrint;
            }
            set
            {
                m_bEnablePrint = value;
            }
        }

        /// <summary>
        /// IncludeBlankProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeBlankProperties
        {
            get
            {
                // The XML element is IncludeBlankProperties, spelled differently from the
                // OptionName constant Include_Empty_Properties; nothing here links the two names.
                return m_bIncludeBlankProperties;
            }
            set
            {
                m_bIncludeBlankProperties = value;
            }
        }

        /// <summary>
        /// EnableMarkUps option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMarkUps
        {
            get
            {
                return m_bEnableMarkUps;
            }
            set
            {
                // Sets only the markups flag; EnableMarkUpEdit keeps its own value, so markups can
                // be off while markup editing stays true.
                m_bEnableMarkUps = value;
            }
        }

        /// <summary>
        /// EnableMarkUpEdit option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMarkUpEdit
        {
            get
            {
                return m_bEnableMarkUpEdit;
            }
            set
            {
                // Last of the twelve options of the R2008 2D class; the setter returns nothing, so
                // a caller gets no sign of whether a later publish uses the value.
                m_bEnableMarkUpEdit = value;
            }
        }

    }

    /// <summary>
    /// Control all 3D DWF options for Inventor version 11
    /// </summary>
    public class InvR11Option_3D : PublishOption
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public InvR11Option_3D()
        {
            // Matches OptionCategoryID.DWF_OPTIONS_INVENTOR_R11_3D; it differs from the R11dwf 3D
            // ID only by the dwf after R11, so a small slip in this string moves an object into
            // the other category.
            ID = @"DwfOptions.Inventor.R11.3D"; 
            // Custom again, while every boolean below starts false: this is the only class here
            // whose constructor turns no option on.
            PublishMode = PublishModel.CustomDWFPublish;
            PasswordProtect = false;
            Password = "";
            // Component and mass properties both start off, so a default object asks for neither.
            ComponentProperties = false;
            MassProperties = false;
            DisplayInViewer = false;
            SheetMetalFlatPattern = false;
            // The sheet metal flat pattern, sheet metal style and both weldment options stay off
            // until a caller or the serializer sets them.
            SheetMetalStyleInformation = false;
            WeldmentPreparation = false;
            WeldmentSymbols = false;
        }

        /// <summary>
        /// PublishMode option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public PublishModel PublishMode
        {
            get
            {
                // Unlike the 2D classes, this category has no AllSheets, ShowExcludedSheets or
                // Include3DModel element; PublishMode is its first option.
                return m_enumPublishMode;
            }
            set
            {
                m_enumPublishMode = value;
            }
        }

        /// <summary>
        /// PasswordProtect option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool PasswordProtect
        {
            get
            {
                return m_bPasswordProtect;
            }
            set
            {
                m_bPasswordProtect = value;
            }
        }

        /// <summary>
        /// Password option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string Password
        {
            get
            {
                return m_strPassword;
            }
            set
            {
                m_strPassword = value;
            }
        }

        /// <summary>
        /// ComponentProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool ComponentProperties
        {
            get
            {
                // Plain read of m_bComponentProperties; the XML element is ComponentProperties,
                // while the OptionName key for the same idea is Publish_Component_Props.
                return m_bComponentProperties;
            }
            set
            {
                m_bComponentProperties = value;
            }
        }

        /// <summary>
        /// MassProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool MassProperties
        {
            get
            {
                return m_bMassProperties;
            }
            set
            {
                // Overwrites the flag with no check against ComponentProperties; either can be on
                // while the other is off.
                m_bMassProperties = value;
            }
        }

        /// <summary>
        /// DisplayInViewer option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool DisplayInViewer
        {
            get
            {
                return m_bDisplayInViewer;
            }
            set
            {
                m_bDisplayInViewer = value;
            }
        }

        /// <summary>
        /// SheetMetalFlatPattern option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool SheetMetalFlatPattern
        {
            get
            {
                // Backed by m_bSheetMetalFlatPattern, a base field that the R11dwf and R2008 3D
                // classes also read through their own SheetMetalFlatPattern property.
                return m_bSheetMetalFlatPattern;
            }
            set
            {
                m_bSheetMetalFlatPattern = value;
            }
        }

        /// <summary>
        /// SheetMetalStyleInformation option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool SheetMetalStyleInformation
        {
            get
            {
                return m_bSheetMetalStyleInformation;
            }
            set
            {
                m_bSheetMetalStyleInformation = value;
            }
        }

        /// <summary>
        /// WeldmentPreparation option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool WeldmentPreparation
        {
            get
            {
                return m_bWeldmentPreparation;
            }
            set
            {
                m_bWeldmentPreparation = value;
            }
        }

        /// <summary>
        /// WeldmentSymbols option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool WeldmentSymbols
        {
            get
            {
                // The property name is plural while the OptionName key is Weldment_Symbol; the
                // serialized element follows this property name.
                return m_bWeldmentSymbols;
            }
            set
            {
                m_bWeldmentSymbols = value;
            }
        }

    }


    /// <summary>
    /// Control all 3D DWF options for Inventor version 11
    /// </summary>
    public class InvR11DwfOption_3D : PublishOption
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public InvR11DwfOption_3D()
        {
            // Matches OptionCategoryID.DWF_OPTIONS_INVENTOR_R11DWF_3D, the 3D counterpart of the
            // R11dwf 2D ID.
            ID = @"DwfOptions.Inventor.R11dwf.3D"; 
            // The ten defaults from here through WeldmentSymbols repeat those of the R11 3D class
            // exactly.
            PublishMode = PublishModel.CustomDWFPublish;
            PasswordProtect = false;
            Password = "";
            ComponentProperties = false;
            MassProperties = false;
            DisplayInViewer = false;
            SheetMetalFlatPattern = false;
            SheetMetalStyleInformation = false;
            WeldmentPreparation = false;
            WeldmentSymbols = false;
            // From here on are the options this class adds: measure and print start on, and each
            // property, BOM, design view, positional representation, animation and all-members
            // option starts off.
            EnableMeasure = true;
            EnablePrint = true;
            IncludeBlankProperties = false;
            BOMStructure = false;
            // BOMStructure and BOMPartsOnly are two separate booleans; nothing stops BOMPartsOnly
            // being true while BOMStructure is false.
            BOMPartsOnly = false;
            IncludeDesignViews = false;
            IncludePositionalReps = false;
            IncludeAnimations = false;
            // The constructor sets all nineteen options the class exposes, so none keeps a value
            // held before this constructor ran.
            IncludeAllMembers = false;
        }

        /// <summary>
        /// PublishMode option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public PublishModel PublishMode
        {
            get
            {
                // Each 3D class declares its own PublishMode over the same base field; changing
                // the attribute or accessor here leaves the other classes unchanged.
                return m_enumPublishMode;
            }
            set
            {
                m_enumPublishMode = value;
            }
        }

        /// <summary>
        /// PasswordProtect option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool PasswordProtect
        {
            get
            {
                return m_bPasswordProtect;
            }
            set
            {
                m_bPasswordProtect = value;
            }
        }

        /// <summary>
        /// Password option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string Password
        {
            get
            {
                return m_strPassword;
            }
            set
            {
                m_strPassword = value;
            }
        }

        /// <summary>
        /// ComponentProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool ComponentProperties
        {
            get
            {
                return m_bComponentProperties;
            }
            set
            {
                m_bComponentProperties = value;
            }
        }

        /// <summary>
        /// MassProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool MassProperties
        {
            get
            {
                return m_bMassProperties;
            }
            set
            {
                m_bMassProperties = value;
            }
        }

        /// <summary>
        /// DisplayInViewer option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool DisplayInViewer
        {
            get
            {
                return m_bDisplayInViewer;
            }
            set
            {
                m_bDisplayInViewer = value;
            }
        }

        /// <summary>
        /// SheetMetalFlatPattern option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool SheetMetalFlatPattern
        {
            get
            {
                return m_bSheetMetalFlatPattern;
            }
            set
            {
                m_bSheetMetalFlatPattern = value;
            }
        }

        /// <summary>
        /// SheetMetalStyleInformation option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool SheetMetalStyleInformation
        {
            get
            {
                return m_bSheetMetalStyleInformation;
            }
            set
            {
                m_bSheetMetalStyleInformation = value;
            }
        }

        /// <summary>
        /// WeldmentPreparation option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool WeldmentPreparation
        {
            get
            {
                return m_bWeldmentPreparation;
            }
            set
            {
                m_bWeldmentPreparation = value;
            }
        }

        /// <summary>
        /// WeldmentSymbols option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool WeldmentSymbols
        {
            get
            {
                return m_bWeldmentSymbols;
            }
            set
            {
                m_bWeldmentSymbols = value;
            }
        }

        /// <summary>
        /// EnableMeasure option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMeasure
        {
            get
            {
                return m_bEnableMeasure;
            }
            set
            {
                // Stores the measure flag with no tie to DisplayInViewer or any other option.
                m_bEnableMeasure = value;
            }
        }


        /// <summary>
        /// EnablePrint option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnablePrint
        {
            get
            {
                return m_bEnablePrint;
            }
            set
            {
                m_bEnablePrint = value;
            }
        }

        /// <summary>
        /// IncludeBlankProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeBlankProperties
        {
            get
            {
                return m_bIncludeBlankProperties;
            }
            set
            {
                m_bIncludeBlankProperties = value;
            }
        }


        /// <summary>
        /// BOMStructure option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool BOMStructure
        {
            get
            {
                // The XML element is BOMStructure, while the OptionName key holds BOM_Structured;
                // the two names are not tied together.
                return m_bBOMStructure;
            }
            set
            {
                m_bBOMStructure = value;
            }
        }

        /// <summary>
        /// BOMPartsOnly option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool BOMPartsOnly
        {
            get
            {
                return m_bBOMPartsOnly;
            }
            set
            {
                // Taken as given, whatever BOMStructure holds.
                m_bBOMPartsOnly = value;
            }
        }


        /// <summary>
        /// IncludeDesignViews option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeDesignViews
        {
            get
            {
                // A single on/off flag; this class stores no list of which design views are meant.
                return m_bIncludeDesignViews;
            }
            set
            {
                m_bIncludeDesignViews = value;
            }
        }

        /// <summary>
        /// IncludePositionalReps option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludePositionalReps
        {
            get
            {
                // A single flag for positional representations, read straight from
                // m_bIncludePositionalReps.
                return m_bIncludePositionalReps;
            }
            set
            {
                m_bIncludePositionalReps = value;
            }
        }

        /// <summary>
        /// IncludeAnimations option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeAnimations
        {
            get
            {
                // Reads m_bIncludeAnimations; the property name adds Include while the OptionName
                // key is just Animations.
                return m_bIncludeAnimations;
            }
            set
            {
                m_bIncludeAnimations = value;
            }
        }
        
        /// <summary>
        /// IncludeAllMembers option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeAllMembers
        {
            get
            {
                return m_bIncludeAllMembers;
            }
            set
            {
                // Last option of the R11dwf 3D class; it stores the flag and nothing else.
                m_bIncludeAllMembers = value;
            }
        }

    }

    /// <summary>
    /// Control all 3D DWF options for Inventor version 2008
    /// </summary>
    public class InvR2008Option_3D : PublishOption
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public InvR2008Option_3D()
        {
            // Matches OptionCategoryID.DWF_OPTIONS_INVENTOR_R2008_3D, the ID with the largest
            // option set among the 3D classes.
            ID = @"DwfOptions.Inventor.R2008.3D";
            // The nineteen defaults through IncludeAllMembers are the same as in the R11dwf 3D
            // class.
            PublishMode = PublishModel.CustomDWFPublish;
            PasswordProtect = false;
            Password = "";
            ComponentProperties = false;
            MassProperties = false;
            DisplayInViewer = false;
            SheetMetalFlatPattern = false;
            SheetMetalStyleInformation = false;
            WeldmentPreparation = false;
            WeldmentSymbols = false;
            EnableMeasure = true;
            EnablePrint = true;
            IncludeBlankProperties = false;
            BOMStructure = false;
            BOMPartsOnly = false;
            IncludeDesignViews = false;
            IncludePositionalReps = false;
            IncludeAnimations = false;
            IncludeAllMembers = false;
            // Additions over R11dwf 3D: markups and markup editing start on and large assembly
            // mode starts off, giving this class twenty-two options in all.
            EnableMarkUps = true;
            EnableMarkUpEdit = true;
            LargeAssemblyMode = false;
        }

        /// <summary>
        /// PublishMode option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public PublishModel PublishMode
        {
            get
            {
                return m_enumPublishMode;
            }
            set
            {
                m_enumPublishMode = value;
            }
        }

        /// <summary>
        /// PasswordProtect option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool PasswordProtect
        {
            get
            {
                return m_bPasswordProtect;
            }
            set
            {
                // Stores only the flag; Password is left as it was.
                m_bPasswordProtect = value;
            }
        }

        /// <summary>
        /// Password option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public string Password
        {
            get
            {
                return m_strPassword;
            }
            set
            {
                // Any string, null included, is stored; a null is then left out of serialized XML
                // and comes back as the constructor's empty string.
                m_strPassword = value;
            }
        }

        /// <summary>
        /// ComponentProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool ComponentProperties
        {
            get
            {
                return m_bComponentProperties;
            }
            set
            {
                m_bComponentProperties = value;
            }
        }

        /// <summary>
        /// MassProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool MassProperties
        {
            get
            {
                return m_bMassProperties;
            }
            set
            {
                m_bMassProperties = value;
            }
        }

        /// <summary>
        /// DisplayInViewer option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool DisplayInViewer
        {
            get
            {
                return m_bDisplayInViewer;
            }
            set
            {
                m_bDisplayInViewer = value;
            }
        }

        /// <summary>
        /// SheetMetalFlatPattern option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool SheetMetalFlatPattern
        {
            get
            {
                return m_bSheetMetalFlatPattern;
            }
            set
            {
                m_bSheetMetalFlatPattern = value;
            }
        }

        /// <summary>
        /// SheetMetalStyleInformation option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool SheetMetalStyleInformation
        {
            get
            {
                return m_bSheetMetalStyleInformation;
            }
            set
            {
                m_bSheetMetalStyleInformation = value;
            }
        }

        /// <summary>
        /// WeldmentPreparation option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool WeldmentPreparation
        {
            get
            {
                return m_bWeldmentPreparation;
            }
            set
            {
                m_bWeldmentPreparation = value;
            }
        }

        /// <summary>
        /// WeldmentSymbols option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool WeldmentSymbols
        {
            get
            {
                return m_bWeldmentSymbols;
            }
            set
            {
                m_bWeldmentSymbols = value;
            }
        }

        /// <summary>
        /// EnableMeasure option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMeasure
        {
            get
            {
                return m_bEnableMeasure;
            }
            set
            {
                // Sets the measure flag on its own; EnablePrint keeps its value.
                m_bEnableMeasure = value;
            }
        }


        /// <summary>
        /// EnablePrint option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnablePrint
        {
            get
            {
                return m_bEnablePrint;
            }
            set
            {
                m_bEnablePrint = value;
            }
        }

        /// <summary>
        /// IncludeBlankProperties option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeBlankProperties
        {
            get
            {
                return m_bIncludeBlankProperties;
            }
            set
            {
                m_bIncludeBlankProperties = value;
            }
        }


        /// <summary>
        /// BOMStructure option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool BOMStructure
        {
            get
            {
                // Same field and element name as the BOMStructure property of the R11dwf 3D class.
                return m_bBOMStructure;
            }
            set
            {
                m_bBOMStructure = value;
            }
        }

        /// <summary>
        /// BOMPartsOnly option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool BOMPartsOnly
        {
            get
            {
                return m_bBOMPartsOnly;
            }
            set
            {
                m_bBOMPartsOnly = value;
            }
        }

        /// <summary>
        /// IncludeDesignViews option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeDesignViews
        {
            get
            {
                return m_bIncludeDesignViews;
            }
            set
            {
                m_bIncludeDesignViews = value;
            }
        }

        /// <summary>
        /// IncludePositionalReps option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludePositionalReps
        {
            get
            {
                return m_bIncludePositionalReps;
            }
            set
            {
                m_bIncludePositionalReps = value;
            }
        }

        /// <summary>
        /// IncludeAnimations option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeAnimations
        {
            get
            {
                return m_bIncludeAnimations;
            }
            set
            {
                m_bIncludeAnimations = value;
            }
        }

        /// <summary>
        /// IncludeAllMembers option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool IncludeAllMembers
        {
            get
            {
                return m_bIncludeAllMembers;
            }
            set
            {
                m_bIncludeAllMembers = value;
            }
        }

        /// <summary>
        /// EnableMarkUps option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMarkUps
        {
            get
            {
                // Read through its own property here, though the R2008 2D class reads the same
                // base field m_bEnableMarkUps.
                return m_bEnableMarkUps;
            }
            set
            {
                m_bEnableMarkUps = value;
            }
        }

        /// <summary>
        /// EnableMarkUpEdit option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool EnableMarkUpEdit
        {
            get
            {
                return m_bEnableMarkUpEdit;
            }
            set
            {
                // Independent of EnableMarkUps; no setter here keeps the two consistent.
                m_bEnableMarkUpEdit = value;
            }
        }

        /// <summary>
        /// LargeAssemblyMode option
        /// </summary>
        [XmlElement(Form = XmlSchemaForm.Unqualified)]
        public bool LargeAssemblyMode
        {
            get
            {
                // The property is LargeAssemblyMode, its field m_bEnableLargeAssemblyMode and the
                // OptionName key Enable_Large_Assembly_Mode; the XML element uses the property
                // name.
                return m_bEnableLargeAssemblyMode;
            }
            set
            {
                // Last option of the R2008 3D class; like every setter here it stores the value
                // with no check.
                m_bEnableLargeAssemblyMode = value;
            }
        }

    }
}
