using System;
using System.Xml.Serialization;

namespace DWFGenerator.DWFLibrary.Utils
{
	/// <summary>
	/// Publish mode enum
	/// </summary>
	public enum PublishModel {
        /// <summary>
        /// Basic publish mode
        /// </summary>
        [XmlEnum(Name = "Basic")]
        BasicDWFPublish = 0xF501,
        
        /// <summary>
        /// Complete publish mode
        /// </summary>
        [XmlEnum(Name = "Complete")]
        CompleteDWFPublish = 0xF502,

        /// <summary>
        /// Custom publish mode
        /// </summary>
        [XmlEnum(Name = "Custom")]
        CustomDWFPublish = 0xF503
	};

    /// <summary>
    /// Public Result Constant
    /// </summary>
    public static class PublishResult
    {
        /// <summary>Means there is no operation</summary>
        public const long DWF_NO_OPERATION = (long)-1;
        /// <summary>Exported Successfully</summary>
        public const long DWF_EXPORT_SUCCESS = (long)0x00000000;
        /// <summary>Export failed, due to some unknow reasons</summary>
        public const long DWF_EXPORT_FAILED = (long)0x00000001;
        /// <summary>Connected DWF wizard to Inventor successfully</summary>
        public const long DWF_CONNECTED = (long)0x00000002;
        /// <summary>Disconnected from Inventor safely</summary>
        public const long DWF_DISCONNECTED = (long)0x00000004;
        /// <summary>Failed to disconnect, because couldn't get active document</summary>
        public const long DWF_DISCONNECT_GETACTIVE_FAILED = (long)0x00000008;
        /// <summary>Failed to disconnect, pop up of document was not disappearing</summary>
        public const long DWF_DISCONNECT_LAUNCH_FAILED = (long)0x00000010;
        /// <summary>Failed to initialize publish options</summary>
        public const long DWF_INIT_FAILED = (long)0x00000020;
        /// <summary>Shut down publish options failed</summary>
        public const long DWF_EXIT_FAILED = (long)0x00000040;
        /// <summary>Publish option setting succeeded</summary>
        public const long DWF_OPTION_SETTING_SUCCESS = (long)0x00000080;
        /// <summary>Publish option setting not supported by CAD</summary>
        public const long DWF_OPTION_SETTING_NOT_SUPPORTED = (long)0x00000100;
        /// <summary>Open Document Failed</summary>
        public const long DWF_OPEN_DOCUMENT_FAILED = (long)0x00000200;
        /// <summary>Parameters contain errors, like wrong data type, null etc.</summary>
        public const long DWF_PARAMETER_ERRORS = (long)0x00000400;

        /// <summary>
        /// Debug Message
        /// </summary>
        /// <param name="e"></param>
        [System.Diagnostics.Conditional("DEBUG")]
        public static void ErrorMessage(Exception e) 
        {
            // Because of Conditional("DEBUG"), calls to this method, and the evaluation of their
            // arguments, are left out of builds without DEBUG; in debug builds the modal box
            // blocks the calling thread until it is closed.
            System.Windows.Forms.MessageBox.Show( e.Message, e.Source, System.Windows.Forms.MessageBoxButtons.OK, 
                System.Windows.Forms.MessageBoxIcon.Error);
        }

    }

    /// <summary>
    /// Public Option Category ID
    /// </summary>
    static class OptionCategoryID
    {
        /// <summary>
        /// Common prefix of the Inventor option IDs;
        /// </summary>
        private const string DWF_OPTIONS_INVENTOR = "DwfOptions.Inventor.";

        /// <summary>
        /// This option ID provides 2D DWF publish mode for Inventor version 11;
        /// </summary>
        public const string DWF_OPTIONS_INVENTOR_R11_2D = DWF_OPTIONS_INVENTOR + "R11.2D";

        /// <summary>
        /// This option ID provides 2D DWF publish mode for Inventor version 11;
        /// </summary>
        public const string DWF_OPTIONS_INVENTOR_R11DWF_2D = DWF_OPTIONS_INVENTOR + "R11dwf.2D";

        /// <summary>
        /// This option ID provides 2D DWF publish mode for Inventor version 2008;
        /// </summary>
        public const string DWF_OPTIONS_INVENTOR_R2008_2D = DWF_OPTIONS_INVENTOR + "R2008.2D";

        /// <summary>
        /// This option ID provides 3D DWF publish mode for Inventor version 11;
        /// </summary>
        public const string DWF_OPTIONS_INVENTOR_R11_3D = DWF_OPTIONS_INVENTOR + "R11.3D";

        ///<summary>
        ///This option ID provides 3D DWF publish mode for Inventor version 11;
        ///</summary>
        public const string DWF_OPTIONS_INVENTOR_R11DWF_3D = DWF_OPTIONS_INVENTOR + "R11dwf.3D";

        /// <summary>
        /// This option ID provides 3D DWF publish mode for Inventor version 2008;
        /// </summary>
        public const string DWF_OPTIONS_INVENTOR_R2008_3D = DWF_OPTIONS_INVENTOR + "R2008.3D";

    };

    /// <summary>
    /// Option Names Defined by the Internal DLL interface;
    /// Every DLL should follow this guideline, or may cause default values
    /// </summary>
    static class OptionName
    {
        /// <summary>
        /// Publish Mode option specifies what .dwfx publishing option to use;
        /// Value type is integer, values could be 0xf501=basic,  0xf502=complete, 0xf503=custom
        /// Custom means options are set from use defined values; 
        /// Example: 0xf503;
        /// </summary>
        public const string PUBLISH_MODE = @"Publish_Mode";

        /// <summary>
        /// AllSheet option specifies whether to publish all drawing sheets into dwf file
        /// Value type is boolean, values could be true or false 
        /// Example: true;
        /// </summary>
        public const string PUBLISH_ALL_SHEETS = @"Publish_All_Sheets";

        /// <summary>
        /// 3DModel option specifies whether to publish 3DModel or not
        /// Value type is boolean, values could be true or false 
        /// Example: false;
        /// </summary>
        public const string PUBLISH_3D_MODELS = @"Publish_3D_Models";

        /// <summary>
        /// PasswordProtect option specifies whether to password protect the dwfx or not
        /// Value type is boolean, values could be true or false
        /// Example: true;
        /// </summary>
        public const string PASSWORD_PROTECT = @"Password_Protect";

        /// <summary>
        /// Password option speifices user defined password for publishing options
        /// Value type is string
        /// Example: "passwordstring"=>passwordstring;
        /// </summary>
        public const string PASSWORD = @"Password";

        /// <summary>
        /// ComponentProperties option specifies whether publishes iProperties for components
        /// Value type is boolean, values could be true or false
        /// Example true;
        /// </summary>
        public const string PUBLISH_COMPONENT_PROPS = @"Publish_Component_Props";

        /// <summary>
        /// MassProperties option speifice whether to publish 3D mass properties
        /// Value type is boolean
        /// Example: false;
        /// </summary>
        public const string PUBLISH_MASS_PROPS = @"Publish_Mass_Props";

        /// <summary>
        /// EnableMeasure option speifices whether to enable measure function in viewer
        /// Value type is boolean
        /// Example: true;
        /// </summary>
        public const string ENABLE_MEASURE = @"Enable_Measure";

        /// <summary>
        /// EnablePrinting option speifies whether to enable print feature in viewer
        /// Value type is boolean
        /// Example: false;
        /// </summary>
        public const string ENABLE_PRINTING = @"Enable_Printing";

        /// <summary>
        /// LaunchViewerAfterPublishing option specifies whether to launch viewer after publishing dwfx
        /// Value type is boolean
        /// Example: false;
        /// </summary>
        public const string LAUNCH_VIEWER = @"Launch_Viewer";

        /// <summary>
        /// 2D SheetMetalPart option specifies whether to publish 2D sheet metal parts
        /// Value type is boolean
        /// Example: false; 
        /// </summary>
        public const string SHEET_METAL_PART = @"Sheet_Metal_Part";

        /// <summary>
        /// SheetMetalFlatPattern option specifies whether to publish 3D sheet metal part in flat pattern
        /// </summary>
        public const string SHEET_METAL_FLAT_PATTERN = @"Sheet_Metal_Flat_Pattern";

        /// <summary>
        /// SheetMetalStyleInformation option specifies whether to publish 3D sheet metal style info
        /// </summary>
        public const string SHEET_METAL_STYLE_INFORMATION = @"Sheet_Metal_Style_Information";

        /// <summary>
        /// WeldmentPreparation option specifies whether to publish 3D weldment preparation
        /// </summary>
        public const string WELDMENT_PREPARATION = @"Weldment_Preparation";

        /// <summary>
        /// WeldmentSymbol option specifies whether to publish 3D weldment symbol
        /// </summary>
        public const string WELDMENT_SYMBOL = @"Weldment_Symbol";

        /// <summary>
        /// Properties option specifies whether to publish properties or not
        /// </summary>
        public const string PROPERTIES = @"Properties";

        /// <summary>
        /// IncludeBlankProperties option specifices whether to publish empty proeprties
        /// </summary>
        public const string INCLUDE_EMPTY_PROPERTIES = @"Include_Empty_Properties";

        /// <summary>
        /// BOMStructure option specifies whether to publish BOM structure
        /// </summary>
        public const string BOM_STRUCTURE = @"BOM_Structured";

        /// <summary>
        /// BOMPartsOnly option specifies genreate BOM only for parts, not sub-assemblies
        /// </summary>
        public const string BOM_PARTS_ONLY = @"BOM_Parts_Only";

        /// <summary>
        /// DesignViews option specifies whether to publish design view files
        /// </summary>
        public const string DESIGN_VIEWS = @"Design_Views";

        /// <summary>
        /// DesignView option specifies the names of design views
        /// </summary>
        public const string DESIGN_VIEW = @"Design_View";

        /// <summary>
        /// PositionalRepresentations option specifies whether to publish positional representation files
        /// </summary>
        public const string POSITIONAL_REPRESENTATIONS = @"Positional_Representations";

        /// <summary>
        /// PositionalRepresentation option specifies the names of the positional representations
        /// </summary>
        public const string POSITIONAL_REPRESENTATION = @"Positional_Representation";

        /// <summary>
        /// Animations option specifies whether to publish animations files
        /// </summary>
        public const string ANIMATIONS = @"Animations";

        /// <summary>
        /// iAssemblyAllMembers option specifies whether to pulish all iAssembly options
        /// </summary>
        public const string IASSEMBLY_ALL_MEMBERS = @"iAssembly_All_Members";

        /// <summary>
        /// iAssembly3DModels option specifies whether all available 3DModels are used
        /// </summary>
        public const string IASSEMBLY_3D_MODELS = @"iAssembly_3D_Models";

        /// <summary>
        /// iAssemblies option specifies member names to be publish
        /// </summary>
        public const string IASSEMBLIES = @"iAssemblies";

        /// <summary>
        /// iPartAllMembers option specifies whether to punlish all iPart options
        /// </summary>
        public const string IPART_ALL_MEMBERS = @"iPart_All_Members";

        /// <summary>
        /// iPart3DModels option specifies whether all available 3DModels are used
        /// </summary>
        public const string IPART_3D_MODELS = @"iPart_3D_Models";

        /// <summary>
        /// iParts option specifies member names to be published
        /// </summary>
        public const string IPARTS = @"iParts";

        /// <summary>
        /// EnableMarkups option specifies whether to include markups files
        /// </summary>
        public const string ENABLE_MARKUPS = @"Enable_Markups";

        /// <summary>
        /// EnableMarkupEdit option specifies whether to include markup editor files
        /// </summary>
        public const string ENABLE_MARKUP_EDITS = @"Enable_Markup_Edits";

        /// <summary>
        /// LargeAssemblyMode option specifies whether to publish huge assembly
        /// </summary>
        public const string ENABLE_LARGE_ASSEMBLY_MODE = @"Enable_Large_Assembly_Mode";

        /// <summary>
        /// Name option specifies the name
        /// </summary>
        public const string NAME = @"Name";

        /// <summary>
        /// 3D Model
        /// </summary>
        public const string _3DMODEL = @"3DModel";

        /// <summary>
        /// Members
        /// </summary>
        public const string MEMBER = @"Member";

    };

}
