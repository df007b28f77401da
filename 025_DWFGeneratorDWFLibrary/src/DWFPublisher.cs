/*
 * Exports an Inventor document to a DWF file through the Inventor translator add-in whose class id
 * matches the stored GUID, and reports the result as a numeric status code instead of throwing.
 * Init attaches to an Inventor application, keeps it in a field and switches it to silent, hidden
 * mode. The two shorter ExportDWF overloads read that field, so Init must run first, and Exit
 * turns silent mode off and quits Inventor. The path-based overload finds or opens the source
 * file, and every overload ends in the one that takes an application and a document, which
 * activates the exporter and hands it an options map. SetDWFOptions fills that map from the option
 * set in PublishOptionsManager that matches the Inventor major and minor version and the document
 * kind, and Set_iParts and Set_iAssemblies add factory member settings.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.IO;

using Inventor;
using DWFGenerator.DWFLibrary.Utils;

namespace DWFGenerator.DWFLibrary
{
    /// <summary>
    /// Each public method returns a long status and turns exceptions into a code, so callers must
    /// check the value. The success codes differ by method: an export returns 0, Init returns 2 and
    /// Exit returns 4.
    /// </summary>
    public class DWFPublisher
    {
        /// <summary>
        /// Init sets this on every successful attach, and Exit quits Inventor only while it is
        /// true. Nothing after the constructor sets it back to false.
        /// </summary>
        private bool m_bCloseInventorApplication;
        /// <summary>
        /// Null until Init assigns it. The document-based ExportDWF overload returns -1 while it is
        /// null, and the path-based overload returns 1024.
        /// </summary>
        private Inventor.Application m_objInventorApplication;
        /// <summary>
        /// Its constructor loads the option sets from a Publish Options.xml file in the user's
        /// roaming application data folder. If that file is absent, it copies one from the current
        /// directory or writes defaults. If loading fails, it falls back to defaults held in
        /// memory.
        /// </summary>
        private PublishOptionsManager m_PublishOptionsManager;

        // Inventor DWF Exporter GUID 
        private const string m_strGUIDInventorDWFExporter = "{0AC6FD95-2F4D-42CE-8BE0-8AEA580399E4}";

        /// <summary>
        /// Constructor
        /// </summary>
        public DWFPublisher()
        {
            m_bCloseInventorApplication = false;
            m_objInventorApplication = null;
            // Building the manager reads or writes the options file while the publisher is being
            // constructed. File errors are caught inside the manager, so construction does not
            // fail because of them.
            m_PublishOptionsManager = new PublishOptionsManager();
        }

        /// <summary>
        /// Core export that the other overloads call. Returns -1 when any argument is null or the
        /// destination is empty, 1 when no add-in with the exporter class id is found or any call
        /// throws, and 0 once SaveCopyAs returns. Because 1 covers both failure cases, a caller
        /// cannot tell a missing exporter from a failed export.
        /// </summary>
        public long ExportDWF(Inventor.Application objInventor, Inventor.Document objDocument,
                                    string strDestinationFileName)
        {
            long lRes = -1;
            try
            {
                if ((null == objInventor) || (null == objDocument) || (string.IsNullOrEmpty(strDestinationFileName)))
                {
                    return lRes;
                }
                ApplicationAddIns oAddIns = null;
                oAddIns = objInventor.ApplicationAddIns;
                TranslatorAddIn oAddIn = null;
                // The add-ins are scanned in collection order and the first one whose
                // ClassIdString matches is cast to TranslatorAddIn. If that cast throws, the catch
                // turns it into 1.
                foreach (Inventor.ApplicationAddIn oTempAddIn in oAddIns)
                {
                    // Check for the Inventor DWF Exporter
                    if (m_strGUIDInventorDWFExporter == oTempAddIn.ClassIdString)
                    {
                        oAddIn = (TranslatorAddIn)oTempAddIn;
                        // The add-in is activated before its options and SaveCopyAs are used. The
                        // break keeps only the first matching add-in.
                        oAddIn.Activate();
                        break;
                    }
                }
                if (null == oAddIn)
                {
                    lRes = 1; //Inventor DWF exporter doesn’t exist.
                    return lRes;
                }

                // Three transient objects carry the request: the context says how data moves, the
                // data medium names the target file, and the map receives the exporter options.
                TranslationContext oContext = objInventor.TransientObjects.CreateTranslationContext();
                DataMedium oStorage = objInventor.TransientObjects.CreateDataMedium();
                NameValueMap oOptions = objInventor.TransientObjects.CreateNameValueMap();

                // The map is filled only when the exporter reports that it takes save-copy-as
                // options for this document. The status from SetDWFOptions is not checked, so a
                // 0x100 result for an unsupported version or a missing option set still leads to
                // an export with the map as it stands.
                if (oAddIn.get_HasSaveCopyAsOptions(objDocument, oContext, oOptions))
                {
                    // 2D and/or 3D option
                    SetDWFOptions(ref oOptions, objInventor, objDocument);
                }

                // The file-browse mechanism together with FileName directs the exporter to write
                // to strDestinationFileName.
                oContext.Type = IOMechanismEnum.kFileBrowseIOMechanism;
                oStorage.FileName = strDestinationFileName;

                oAddIn.SaveCopyAs(objDocument, oContext, oOptions, oStorage);

                // Reaching this line only means SaveCopyAs returned without throwing; the output
                // file itself is not inspected.
                lRes = 0;
            }
            catch (Exception exp)
            {
                lRes = 1;
            }
            return lRes;
        }


        /// <summary>
        /// Exports a document the caller already holds, using the application stored by Init.
        /// Returns -1 if the document is null or the destination is empty; otherwise it returns the
        /// core overload's code, which is also -1 when Init never set the application.
        /// </summary>
        public long ExportDWF(Inventor.Document objDocument, string strDestinationFileName)
        {
            long lRes = -1;
            try
            {
                //check params
                Document oDoc;
                oDoc=objDocument;
                if ((null != oDoc) && ((!string.IsNullOrEmpty(strDestinationFileName))))
                {
                    lRes = ExportDWF(m_objInventorApplication, oDoc, strDestinationFileName);
                }
            }
            catch (Exception exp)
            {
                lRes = 1;
            }
            return lRes;
        }

        /// <summary>
        /// Exports a document given by its path. Returns 1024 when Init has not run or either file
        /// path is empty, 512 when the file is neither open nor openable, and 1 on any exception.
        /// Otherwise it returns the core overload's 0, 1 or -1.
        /// </summary>
        public long ExportDWF(string strProjectName, string strFullFileName, string strDestinationFileName)
        {
            // Records whether this call opened the document. Only such a document is closed
            // afterwards; one that was already open in Inventor stays open.
            bool bOpenSourceDoc=false;
            long lRes = -1;
            try
            {
                // After this check, a project path that is empty or does not exist is skipped
                // silently and the active project stays as it was. An existing project path
                // replaces the application's project file before the document is looked up or
                // opened.
                if ((null == m_objInventorApplication) || 
                    (string.IsNullOrEmpty(strFullFileName)) ||
                    (string.IsNullOrEmpty(strDestinationFileName)))
                {
                    lRes = 1024;
                }
                else
                {
                    // 1. Set project file
                    // set the project location
                    // first check to see whether the file paramter is set
                    string sProjectPath = strProjectName;

                    // verify that the file exists, that it has the right extension, and then try to use it
                    // if there was an error, then the active project will be left unchanged
                    if (!string.IsNullOrEmpty(sProjectPath))
                    {
                        // verify that the path is a valid
                        if (File.Exists(sProjectPath))
                        {
                            // well lets set the active project file to this one
                            m_objInventorApplication.FileLocations.FileLocationsFile = sProjectPath;
                        }
                    }

                    // 2. Open source document
                    Documents oDocs=null;
                    Document oSourceDoc = null;
                    oDocs = m_objInventorApplication.Documents;
                    // The Count test only avoids an empty loop. With no open documents, control
                    // falls through to Open.
                    if(oDocs.Count>0)
                    {
                        // The comparison is ordinal, case-insensitive and on the full path. A path
                        // that differs only in letter case matches an open document, but a
                        // relative form of the same file does not.
                        foreach(Document oDoc in oDocs)
                        {
                            // Case-insensitive path match, as file paths are on Windows.
                            if(string.Equals(strFullFileName, oDoc.FullFileName, StringComparison.OrdinalIgnoreCase))
                            {
                                oSourceDoc = oDoc;
                                break;
                            }
                        }
                    }
                    if(null==oSourceDoc)
                    {
                        // Open is reached only when no open document matched the path.
                        oSourceDoc = oDocs.Open(strFullFileName, true);
                        if(null!=oSourceDoc)
                        {
                            bOpenSourceDoc = true;
                        }
                    }
                    // A null result from Open gives 512 and no export is attempted.
                    if(null==oSourceDoc)
                    {
                        // open source doc failure
                        lRes = 512;
                    }
                    else
                    {
                        lRes = ExportDWF(m_objInventorApplication, oSourceDoc, strDestinationFileName);
                    }
                    // close source doc if is opened it
                    if(bOpenSourceDoc)
                    {
                        // The close follows the export whatever code it returned, but only for a
                        // document that this call opened.
                        oSourceDoc.Close(true);
                    }
                }
            }
            catch (Exception exp)
            {
                lRes = 1;
            }
            return lRes;
        }

        /// <summary>
        /// Attaches to Inventor and stores the application for the other methods. Returns 2 on
        /// success, 16 when no application object comes back and 32 when the attempt throws. The
        /// field is cleared first, so a failure before the assignment leaves it null rather than
        /// pointing at an earlier instance.
        /// </summary>
        public long Init()
        {
            long lRes = -1;
            try
            {
                m_objInventorApplication = null;

                //bring in the progid
                //just in case the host appliacation has already launched another instance
                m_objInventorApplication = Inventor.Application.GetOrCreate();
                // A null result returns 16 before any mode setting is changed.
                if (null == m_objInventorApplication)
                {
                    lRes = 16;
                    return lRes;
                }
                // Silent mode and an invisible window are set before any export, so Inventor shows
                // no dialogs or window during batch work. Exit turns silent mode off again.
                m_objInventorApplication.SilentOperation = true;
                m_objInventorApplication.Visible = false;
                m_bCloseInventorApplication = true;

                lRes = 2;
            }
            catch (Exception exp)
            {
                lRes = 32;
            }
            return lRes;
        }

        /// <summary>
        /// Reverses Init. Returns 4 only when it quits Inventor, 64 on an exception, and -1 when no
        /// application is attached or the quit flag is false. The field keeps its value after Quit.
        /// </summary>
        public long Exit()
        {
            long lRes = -1;
            try
            {
                if (null != m_objInventorApplication)
                {
                    //turn back to ordinary mode
                    m_objInventorApplication.SilentOperation = false;

                    //only quit Inventor application when it wasn't opened before
                    if (m_bCloseInventorApplication)
                    {
                        m_objInventorApplication.Quit();
                        lRes = 4;
                    }
                }                
            }
            catch (Exception exp)
            {
                lRes = 64;
            }
            return lRes;
        }



        /// <summary>
        /// Set DWF Options 
        /// </summary>
        /// <param name="oOptions">NameValueMap</param>
        /// <returns>status code</returns>
        private long SetDWFOptions(ref NameValueMap oOptions, Inventor.Application objInventor, Inventor.Document objDoc)
        {
            // Returns 0x80 when options were written and 0x100 when the version, the document type
            // or the needed option set is not supported. The 3D branches always end with 0x80,
            // which replaces any 0x100 returned by Set_iParts or Set_iAssemblies.
            long lRes = -1;
            SoftwareVersion objVersion = objInventor.SoftwareVersion;
            long lInvVersion = objVersion.Major;
            long lReleaseVersion = objVersion.Minor;
            DocumentTypeEnum eDocType = objDoc.DocumentType;
            // Dispatch uses Major, then Minor. Major 11 with Minor 5 uses the InvR11Dwf sets,
            // Major 11 with any other Minor uses the InvR11 sets, Major 12 uses the InvR2008 sets,
            // and any other Major gives 0x100. For example, Major 11 with Minor 1 goes to the
            // InvR11 branch.
            switch (lInvVersion)
            {
                case 11:
                    if (5 == lReleaseVersion)
                    {
                        //Inventor R11
                        if (DocumentTypeEnum.kDrawingDocumentObject == eDocType)
                        {
                            InvR11DwfOption_2D oInvR11DwfOption_2D = null;
                            // The set is looked up by its string id. The as cast gives null if the
                            // lookup returns null or an item of another type, and either way 0x100
                            // is returned before any key is written.
                            oInvR11DwfOption_2D = m_PublishOptionsManager.PublishOptions.ItemByID("DwfOptions.Inventor.R11dwf.2D") as InvR11DwfOption_2D;
                            if(null==oInvR11DwfOption_2D)
                            {
                                lRes = 0x100;
                                return lRes;
                            }
                            // for Inventor DWF exporter
                            oOptions.set_Value("Publish_Mode", oInvR11DwfOption_2D.PublishMode);
                            oOptions.set_Value("Publish_All_Sheets", oInvR11DwfOption_2D.AllSheets);
                            oOptions.set_Value("Publish_3D_Models", oInvR11DwfOption_2D.Include3DModel);
                            oOptions.set_Value("Password_Protect", oInvR11DwfOption_2D.PasswordProtect);
                            oOptions.set_Value("Password", oInvR11DwfOption_2D.Password);
                            oOptions.set_Value("Enable_Measure", oInvR11DwfOption_2D.EnableMeasure);
                            oOptions.set_Value("Enable_Printing", oInvR11DwfOption_2D.EnablePrint);
                            oOptions.set_Value("Launch_Viewer", oInvR11DwfOption_2D.DisplayInViewer);

                            lRes = 0x80;
                        }
                        // Assembly, Part, Presentation documents
                        else if ((DocumentTypeEnum.kAssemblyDocumentObject == eDocType) ||
                              (DocumentTypeEnum.kPartDocumentObject == eDocType) ||
                              (DocumentTypeEnum.kPresentationDocumentObject == eDocType))
                        {
                            // Presentation documents take the same 3D option set as parts and
                            // assemblies; the part-only and assembly-only steps below simply do
                            // not apply to them.
                            InvR11DwfOption_3D oInvR11DwfOption_3D = null;
                            oInvR11DwfOption_3D = m_PublishOptionsManager.PublishOptions.ItemByID("DwfOptions.Inventor.R11dwf.3D") as InvR11DwfOption_3D;
                            if(null==oInvR11DwfOption_3D)
                            {
                                lRes = 0x100;
                                return lRes;
                            }
                            // for Inventor DWF exporter
                            oOptions.set_Value("Publish_Mode", oInvR11DwfOption_3D.PublishMode);
                            oOptions.set_Value("Password_Protect", oInvR11DwfOption_3D.PasswordProtect);
                            oOptions.set_Value("Password", oInvR11DwfOption_3D.Password);
                            oOptions.set_Value("Publish_Component_Props", oInvR11DwfOption_3D.ComponentProperties);
                            oOptions.set_Value("Publish_Mass_Props", oInvR11DwfOption_3D.MassProperties);
                            oOptions.set_Value("Enable_Measure", oInvR11DwfOption_3D.EnableMeasure);
                            oOptions.set_Value("Enable_Printing", oInvR11DwfOption_3D.EnablePrint);
                            oOptions.set_Value("Launch_Viewer", oInvR11DwfOption_3D.DisplayInViewer);
                            oOptions.set_Value("Sheet_Metal_Flat_Pattern", oInvR11DwfOption_3D.SheetMetalFlatPattern);
                            oOptions.set_Value("Sheet_Metal_Style_Information", oInvR11DwfOption_3D.SheetMetalStyleInformation);
                            // Sheet_Metal_Part is set to true in every 3D branch rather than read
                            // from the option set.
                            oOptions.set_Value("Sheet_Metal_Part", true);
                            oOptions.set_Value("Weldment_Preparation", oInvR11DwfOption_3D.WeldmentPreparation);
                            oOptions.set_Value("Weldment_Symbol", oInvR11DwfOption_3D.WeldmentSymbols);
                            oOptions.set_Value("Include_Empty_Properties", oInvR11DwfOption_3D.IncludeBlankProperties);

                            // part files
                            if (DocumentTypeEnum.kPartDocumentObject == eDocType)
                            {
                                PartDocument oPartDoc = null;
                                oPartDoc = objDoc as PartDocument;
                                // Only a document that casts to PartDocument and is an iPart
                                // factory gets the iPart member options.
                                if ((null != oPartDoc) && (oPartDoc.ComponentDefinition.IsiPartFactory))
                                {
                                    // need to set up iPart factory options
                                    lRes = Set_iParts(ref oOptions, objInventor, oPartDoc, oInvR11DwfOption_3D.IncludeAllMembers);
                                }
                            }

                            // assembly files
                            if (DocumentTypeEnum.kAssemblyDocumentObject == eDocType)
                            {
                                // In this branch the BOM keys are written only for assemblies,
                                // whereas the Major 12 branch writes them for every 3D document.
                                oOptions.set_Value("BOM_Structured", oInvR11DwfOption_3D.BOMStructure);
                                oOptions.set_Value("BOM_Parts_Only", oInvR11DwfOption_3D.BOMPartsOnly);
                                AssemblyDocument oAssemblyDoc = null;
                                oAssemblyDoc = objDoc as AssemblyDocument;
                                if (null != oAssemblyDoc)
                                {
                                    // Design_Views is always set for an assembly; the map is empty
                                    // when design views are turned off or none qualify.
                                    NameValueMap hsDesignViews = objInventor.TransientObjects.CreateNameValueMap();

                                    if (oInvR11DwfOption_3D.IncludeDesignViews)
                                    {
                                        // create a list of the design views to include in DWF file.
                                        DesignViewRepresentations oDesignViewReps = null;
                                        oDesignViewReps = oAssemblyDoc.ComponentDefinition.RepresentationsManager.DesignViewRepresentations;
                                        // Representation collections are indexed from 1 to Count.
                                        // Only master and private design views are listed, and
                                        // each key keeps its collection index, so gaps can appear:
                                        // if views 1 and 3 qualify, the keys are Design_View1 and
                                        // Design_View3.
                                        for (int iIndex = 1; (iIndex <= oDesignViewReps.Count); iIndex += 1)
                                        {
                                            DesignViewRepresentation oDesignRep = oDesignViewReps[iIndex];
                                            if ((DesignViewTypeEnum.kMasterDesignViewType == oDesignRep.DesignViewType) ||
                                              (DesignViewTypeEnum.kPrivateDesignViewType == oDesignRep.DesignViewType))
                                            {
                                                NameValueMap hsAttributes = null;
                                                hsAttributes = objInventor.TransientObjects.CreateNameValueMap();
                                                hsAttributes.Add("Name", oDesignRep.Name);
                                                // The D format without a precision gives plain
                                                // digits, so index 12 becomes Design_View12.
                                                string strDesignViewName = "Design_View" + iIndex.ToString("D");
                                                hsDesignViews.set_Value(strDesignViewName, hsAttributes);
                                            }
                                        }
                                    }
                                    oOptions.set_Value("Design_Views", hsDesignViews);

                                    NameValueMap hsPositionalReps = objInventor.TransientObjects.CreateNameValueMap();
                                    if (oInvR11DwfOption_3D.IncludePositionalReps)
                                    {
                                        // Determine whether the document has any positional representations.
                                        PositionalRepresentations oPositionalReps = null;
                                        oPositionalReps = oAssemblyDoc.ComponentDefinition.RepresentationsManager.PositionalRepresentations;
                                        // Positional representations are listed only when there
                                        // are at least two; with exactly one, the map stays empty.
                                        // When they are listed, every entry is included, so a
                                        // Count of 3 gives Positional_Representation1 to
                                        // Positional_Representation3.
                                        if (oPositionalReps.Count > 1)
                                        {
                                            for (int iIndex = 1; (iIndex <= oPositionalReps.Count); iIndex += 1)
                                            {
                                                PositionalRepresentation oPositionalRep = oPositionalReps[iIndex];
                                                NameValueMap hsAttributes = null;
                                                hsAttributes = objInventor.TransientObjects.CreateNameValueMap();
                                                hsAttributes.Add("Name", oPositionalRep.Name);
                                                string sPositionalRepName = "Positional_Representation" + iIndex.ToString("D");
                                                hsPositionalReps.set_Value(sPositionalRepName, hsAttributes);
                                            }
                                        }
                                    }
                                    oOptions.set_Value("Positional_Representations", hsPositionalReps);

                                    if (oAssemblyDoc.ComponentDefinition.IsiAssemblyFactory)
                                    {
                                        // need to set up iAssembly factory options
                                        lRes = Set_iAssemblies(ref oOptions, objInventor, oAssemblyDoc, oInvR11DwfOption_3D.IncludeAllMembers);
                                    }
                                }
                            }
                            // Animations is written for every 3D document type, after the part and
                            // assembly steps.
                            oOptions.set_Value("Animations", oInvR11DwfOption_3D.IncludeAnimations);

                            lRes = 0x80;
                        }
                        else
                        {
                            lRes = 0x100;
                        }// doc type
                    }
                    else
                    {
                        //Inventor R11.1
                        if (DocumentTypeEnum.kDrawingDocumentObject == eDocType)
                        {
                            // This 2D set writes fewer keys than the other 2D sets: it has no
                            // measure, printing, markup or blank-property settings.
                            InvR11Option_2D oInvR11Option_2D = null;
                            oInvR11Option_2D = m_PublishOptionsManager.PublishOptions.ItemByID("DwfOptions.Inventor.R11.2D") as InvR11Option_2D;
                            if (null == oInvR11Option_2D)
                            {
                                lRes = 0x100;
                                return lRes;
                            }
                            //for 2D

                            oOptions.set_Value("Publish_Mode", oInvR11Option_2D.PublishMode);
                            oOptions.set_Value("Publish_All_Sheets", oInvR11Option_2D.AllSheets);
                            oOptions.set_Value("Publish_3D_Models", oInvR11Option_2D.Include3DModel);
                            oOptions.set_Value("Password_Protect", oInvR11Option_2D.PasswordProtect);
                            oOptions.set_Value("Password", oInvR11Option_2D.Password);
                            oOptions.set_Value("Launch_Viewer", oInvR11Option_2D.DisplayInViewer);

                            lRes = 0x80;
                        }
                        // Assembly, Part, Presentation documents
                        else if ((DocumentTypeEnum.kAssemblyDocumentObject == eDocType) ||
                              (DocumentTypeEnum.kPartDocumentObject == eDocType) ||
                              (DocumentTypeEnum.kPresentationDocumentObject == eDocType))
                        {
                            // This 3D set writes no BOM, measure, printing, design view,
                            // positional, iPart, iAssembly, animation or blank-property keys.
                            InvR11Option_3D oInvR11Option_3D = null;
                            oInvR11Option_3D = m_PublishOptionsManager.PublishOptions.ItemByID("DwfOptions.Inventor.R11.3D") as InvR11Option_3D;
                            if (null == oInvR11Option_3D)
                            {
                                lRes = 0x100;
                                return lRes;
                            }
                            //for 3D
                            oOptions.set_Value("Publish_Mode", oInvR11Option_3D.PublishMode);
                            oOptions.set_Value("Password_Protect", oInvR11Option_3D.PasswordProtect);
                            oOptions.set_Value("Password", oInvR11Option_3D.Password);
                            oOptions.set_Value("Publish_Component_Props", oInvR11Option_3D.ComponentProperties);
                            oOptions.set_Value("Publish_Mass_Props", oInvR11Option_3D.MassProperties);
                            oOptions.set_Value("Launch_Viewer", oInvR11Option_3D.DisplayInViewer);
                            oOptions.set_Value("Sheet_Metal_Flat_Pattern", oInvR11Option_3D.SheetMetalFlatPattern);
                            oOptions.set_Value("Sheet_Metal_Style_Information", oInvR11Option_3D.SheetMetalStyleInformation);
                            oOptions.set_Value("Sheet_Metal_Part", true);
                            oOptions.set_Value("Weldment_Preparation", oInvR11Option_3D.WeldmentPreparation);
                            oOptions.set_Value("Weldment_Symbol", oInvR11Option_3D.WeldmentSymbols);

                            lRes = 0x80;
                        }
                        else
                        {
                            lRes = 0x100;
                        }// doc type
                    }
                    break;
                case 12:
                    //Inventor 2008
                    if (DocumentTypeEnum.kDrawingDocumentObject == eDocType)
                    {
                        InvR2008Option_2D oInvR2008Option_2D = null;
                        oInvR2008Option_2D = m_PublishOptionsManager.PublishOptions.ItemByID("DwfOptions.Inventor.R2008.2D") as InvR2008Option_2D;
                        if (null == oInvR2008Option_2D)
                        {
                            lRes = 0x100;
                            return lRes;
                        }
                        //for 2D
                        oOptions.set_Value("Publish_Mode", oInvR2008Option_2D.PublishMode);
                        oOptions.set_Value("Publish_All_Sheets", oInvR2008Option_2D.AllSheets);
                        oOptions.set_Value("Publish_3D_Models", oInvR2008Option_2D.Include3DModel);
                        oOptions.set_Value("Password_Protect", oInvR2008Option_2D.PasswordProtect);
                        oOptions.set_Value("Password", oInvR2008Option_2D.Password);
                        oOptions.set_Value("Enable_Measure", oInvR2008Option_2D.EnableMeasure);
                        oOptions.set_Value("Enable_Printing", oInvR2008Option_2D.EnablePrint);
                        oOptions.set_Value("Launch_Viewer", oInvR2008Option_2D.DisplayInViewer);
                        oOptions.set_Value("Include_Empty_Properties", oInvR2008Option_2D.IncludeBlankProperties);
                        oOptions.set_Value("Enable_Markups", oInvR2008Option_2D.EnableMarkUps);
                        oOptions.set_Value("Enable_Markup_Edits", oInvR2008Option_2D.EnableMarkUpEdit);

                        // For drawings, the BOM and large assembly keys are written as false
                        // rather than read from the option set.
                        oOptions.set_Value("BOM_Structured", false);
                        oOptions.set_Value("BOM_Parts_Only", false);
                        oOptions.set_Value("Enable_Large_Assembly_Mode", false);

                        lRes = 0x80;
                    }
                    // Assembly, Part, Presentation documents
                    else if ((DocumentTypeEnum.kAssemblyDocumentObject == eDocType) ||
                              (DocumentTypeEnum.kPartDocumentObject == eDocType) ||
                              (DocumentTypeEnum.kPresentationDocumentObject == eDocType))
                    {
                        InvR2008Option_3D oInvR2008Option_3D = null;
                        oInvR2008Option_3D = m_PublishOptionsManager.PublishOptions.ItemByID("DwfOptions.Inventor.R2008.3D") as InvR2008Option_3D;
                        if (null == oInvR2008Option_3D)
                        {
                            lRes = 0x100;
                            return lRes;
                        }
                        // for 3D
                        oOptions.set_Value("Publish_Mode", oInvR2008Option_3D.PublishMode);
                        oOptions.set_Value("Password_Protect", oInvR2008Option_3D.PasswordProtect);
                        oOptions.set_Value("Password", oInvR2008Option_3D.Password);
                        oOptions.set_Value("Publish_Component_Props", oInvR2008Option_3D.ComponentProperties);
                        oOptions.set_Value("Publish_Mass_Props", oInvR2008Option_3D.MassProperties);
                        oOptions.set_Value("Enable_Measure", oInvR2008Option_3D.EnableMeasure);
                        oOptions.set_Value("Enable_Printing", oInvR2008Option_3D.EnablePrint);
                        oOptions.set_Value("Enable_Markups", oInvR2008Option_3D.EnableMarkUps);
                        oOptions.set_Value("Enable_Markup_Edits", oInvR2008Option_3D.EnableMarkUpEdit);
                        oOptions.set_Value("BOM_Structured", oInvR2008Option_3D.BOMStructure);
                        oOptions.set_Value("BOM_Parts_Only", oInvR2008Option_3D.BOMPartsOnly);
                        oOptions.set_Value("Launch_Viewer", oInvR2008Option_3D.DisplayInViewer);
                        oOptions.set_Value("Include_Empty_Properties", oInvR2008Option_3D.IncludeBlankProperties);
                        oOptions.set_Value("Sheet_Metal_Flat_Pattern", oInvR2008Option_3D.SheetMetalFlatPattern);
                        oOptions.set_Value("Sheet_Metal_Style_Information", oInvR2008Option_3D.SheetMetalStyleInformation);
                        oOptions.set_Value("Sheet_Metal_Part", true);
                        oOptions.set_Value("Weldment_Preparation", oInvR2008Option_3D.WeldmentPreparation);
                        oOptions.set_Value("Weldment_Symbol", oInvR2008Option_3D.WeldmentSymbols);

                        // Large assembly mode comes from the option set for every 3D type, not
                        // only for assemblies.
                        oOptions.set_Value("Enable_Large_Assembly_Mode", oInvR2008Option_3D.LargeAssemblyMode);

                        // part files
                        if (DocumentTypeEnum.kPartDocumentObject == eDocType)
                        {
                            PartDocument oPartDoc = null;
                            oPartDoc = objDoc as PartDocument;
                            if ((null != oPartDoc) && (oPartDoc.ComponentDefinition.IsiPartFactory))
                            {
                                // need to set up iPart factory options
                                lRes = Set_iParts(ref oOptions, objInventor, oPartDoc, oInvR2008Option_3D.IncludeAllMembers);
                            }
                        }

                        // assembly files
                        if (DocumentTypeEnum.kAssemblyDocumentObject == eDocType)
                        {
                            AssemblyDocument oAssemblyDoc = null;
                            oAssemblyDoc = objDoc as AssemblyDocument;
                            if (null != oAssemblyDoc)
                            {
                                NameValueMap hsDesignViews = objInventor.TransientObjects.CreateNameValueMap();

                                if (oInvR2008Option_3D.IncludeDesignViews)
                                {
                                    // create a list of the design views to include in DWF file.
                                    DesignViewRepresentations oDesignViewReps = null;
                                    oDesignViewReps = oAssemblyDoc.ComponentDefinition.RepresentationsManager.DesignViewRepresentations;
                                    for (int iIndex = 1; (iIndex <= oDesignViewReps.Count); iIndex += 1)
                                    {
                                        DesignViewRepresentation oDesignRep = oDesignViewReps[iIndex];
                                        if ((DesignViewTypeEnum.kMasterDesignViewType == oDesignRep.DesignViewType) ||
                                        (DesignViewTypeEnum.kPrivateDesignViewType == oDesignRep.DesignViewType))
                                        {
                                            NameValueMap hsAttributes = null;
                                            hsAttributes = objInventor.TransientObjects.CreateNameValueMap();
                                            hsAttributes.Add("Name", oDesignRep.Name);
                                            string sDesignViewName = "Design_View" + iIndex.ToString("D");
                                            hsDesignViews.set_Value(sDesignViewName, hsAttributes);
                                        }
                                    }
                                }
                                oOptions.set_Value("Design_Views", hsDesignViews);

                                NameValueMap hsPositionalReps = objInventor.TransientObjects.CreateNameValueMap();
                                if (oInvR2008Option_3D.IncludePositionalReps)
                                {
                                    // Determine whether the document has any positional representations.
                                    PositionalRepresentations oPositionalReps = null;
                                    oPositionalReps = oAssemblyDoc.ComponentDefinition.RepresentationsManager.PositionalRepresentations;
                                    if (oPositionalReps.Count > 1)
                                    {
                                        for (int iIndex = 1; (iIndex <= oPositionalReps.Count); iIndex += 1)
                                        {
                                            PositionalRepresentation oPositionalRep = oPositionalReps[iIndex];
                                            NameValueMap hsAttributes = null;
                                            hsAttributes = objInventor.TransientObjects.CreateNameValueMap();
                                            hsAttributes.Add("Name", oPositionalRep.Name);
                                            string sPositionalRepName = "Positional_Representation" + iIndex.ToString("D");
                                            hsPositionalReps.set_Value(sPositionalRepName, hsAttributes);
                                        }
                                    }
                                }
                                oOptions.set_Value("Positional_Representations", hsPositionalReps);

                                if (oAssemblyDoc.ComponentDefinition.IsiAssemblyFactory)
                                {
                                    // need to set up iAssembly factory options
                                    lRes = Set_iAssemblies(ref oOptions, objInventor, oAssemblyDoc, oInvR2008Option_3D.IncludeAllMembers);
                                }
                            }
                        }
                        oOptions.set_Value("Animations", oInvR2008Option_3D.IncludeAnimations);

                        lRes = 0x80;
                    }
                    else
                    {
                        lRes = 0x100;
                    }// doc type
                    break;
                default:
                    // Any major version other than 11 or 12 leaves the map unchanged.
                    lRes = 0x100;
                    break;
            }//switch
            return lRes;
        }

        /// <summary>
        /// Set iPart design view options 
        /// </summary>
        /// <param name="oOptions">NameValueMap</param>
        /// <returns>status code</returns>						  
        private long Set_iParts(ref NameValueMap oOptions, Inventor.Application oInventor, Inventor.PartDocument oPartDoc, bool bIncludeAllMembers)
        {
            // Starts at 0x80 and drops to 0x100 only when a single member is wanted but the
            // factory has no default row. Both the all-members key and the 3D-model key take
            // bIncludeAllMembers, so true requests every member and writes no iParts map.
            long lRes = 0x80;

            oOptions.set_Value("iPart_All_Members", bIncludeAllMembers);

            // Use 3D model attribute to control whether to include 3D model(should not use All Members attribute)
            oOptions.set_Value("iPart_3D_Models", bIncludeAllMembers);

            if (false == bIncludeAllMembers)
            {
                iPartTableRow oiPartRow = null;
                // iPartFactory is read without a null check; the caller only comes here when
                // IsiPartFactory is true.
                oiPartRow = oPartDoc.ComponentDefinition.iPartFactory.DefaultRow;
                if (null != oiPartRow)
                {
                    string strMemberName = oiPartRow.MemberName;

                    // Exactly one entry is written, always under the row key Member1, naming the
                    // default row's member with its 3D model on. For example, a default member
                    // named Bolt-01 yields iParts holding Member1 with Name Bolt-01 and 3DModel
                    // true.
                    string strRowName = "Member1";

                    NameValueMap hsiParts = null;
                    hsiParts = oInventor.TransientObjects.CreateNameValueMap();

                    NameValueMap hsAttributes = null;
                    hsAttributes = oInventor.TransientObjects.CreateNameValueMap();

                    hsAttributes.set_Value("Name", strMemberName);
                    hsAttributes.set_Value("3DModel", true);

                    hsiParts.set_Value(strRowName, hsAttributes);
                    oOptions.set_Value("iParts", hsiParts);
                }
                else
                {
                    lRes = 0x100;
                }
            }

            return lRes;
        }

        /// <summary>
        /// Set iAssembly design view options 
        /// </summary>
        /// <param name="oOptions">NameValueMap</param>						  
		private long Set_iAssemblies(ref NameValueMap oOptions, Inventor.Application oInventor, Inventor.AssemblyDocument oAssemblyDoc, bool bIncludeAllMembers)
        {
            // Follows the same steps as Set_iParts with the iAssembly keys and the assembly
            // factory's default row. It writes one Member1 entry when bIncludeAllMembers is false
            // and returns 0x100 when there is no default row.
            long lRes = 0x80;

            oOptions.set_Value("iAssembly_All_Members", bIncludeAllMembers);

            // Use 3D model attribute to control whether to include 3D model(should not use All Members attribute)
            oOptions.set_Value("iAssembly_3D_Models", bIncludeAllMembers);

            if (false == bIncludeAllMembers)
            {
                iAssemblyTableRow oiAssemblyRow = null;
                // iAssemblyFactory is read without a null check; the caller only comes here when
                // IsiAssemblyFactory is true.
                oiAssemblyRow = oAssemblyDoc.ComponentDefinition.iAssemblyFactory.DefaultRow;
                if (null != oiAssemblyRow)
                {
                    string strMemberName = oiAssemblyRow.MemberName;

                    string strRowName = "Member1";

                    NameValueMap hsiAssemblies = null;
                    hsiAssemblies = oInventor.TransientObjects.CreateNameValueMap();

                    NameValueMap hsAttributes = null;
                    hsAttributes = oInventor.TransientObjects.CreateNameValueMap();

                    hsAttributes.set_Value("Name", strMemberName);
                    hsAttributes.set_Value("3DModel", true);

                    hsiAssemblies.set_Value(strRowName, hsAttributes);
                    oOptions.set_Value("iAssemblies", hsiAssemblies);
                }
                else
                {
                    lRes = 0x100;
                }
            }

            return lRes;
        }

    }//class DWFPubliser
}//namespace DWFGenerator.DWFLibrary
