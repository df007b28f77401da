using System;
using System.Collections.Generic;
using System.Collections;
using System.Diagnostics;
using System.Text;
using Inventor;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.ExtensionHandlerInventor.XmlHelpers;
using System.Xml.Serialization;
using System.IO;
using System.Runtime.InteropServices;
using System.Web.Services.Discovery;
using Connectivity.Services.Document;
using Connectivity.Explorer.BatchPlot;
using Connectivity.Common.BatchPlot;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// Wraps one headless CAD server and at most one open document; Dispose closes that document
	/// and restores the project file that was active when the server was first created.
	/// </summary>
	public class Apprentice : IDisposable
	{
		#region Private_Members_and_Methods

		private string m_prevIPJFile;
		private ApprenticeServerComponentClass m_apprenticeServer;
		private ApprenticeServerDocument m_openDoc;

		/// <summary>
		/// One referenced file of the open document. FullFileName gives the new path once one is
		/// set, otherwise the original.
		/// </summary>
		private class ReferenceFileCacheEntry
		{
			private string m_origFullFileName;
			private string m_newFullFileName;
			private bool m_isDatabaseRedirection;
			private int m_redirectionIndex;
			public ReferenceFileCacheEntry(string origFullFileName,
				bool isDatabaseRedirection,
				int redirectionIndex)
			{
				m_origFullFileName = origFullFileName;
				m_isDatabaseRedirection = isDatabaseRedirection;
				m_redirectionIndex = redirectionIndex;
			}
			public string FullFileName
			{
				get
				{
					return (m_newFullFileName == null) ?
						OriginalFullFileName : m_newFullFileName;
				}
			}
			public string OriginalFullFileName
			{
				get { return m_origFullFileName; }
			}
			public string NewFullFileName
			{
				get { return m_newFullFileName; }
				set { m_newFullFileName = value; }
			}
			public bool IsDatabaseRedirection
			{
				get { return m_isDatabaseRedirection; }
			}
			public int RedirectionIndex
			{
				get { return m_redirectionIndex; }
			}
		}
		private List<ReferenceFileCacheEntry> m_rfCache;

		/// <summary>
		/// Maps a referenced file's current path to the redirection index stored in the document.
		/// </summary>
		private class ReferenceInfo
		{
			private int[] m_indices;
			private string[] m_currentPaths;
			public ReferenceInfo(ApprenticeServerDocument apprenticeServerDocument)
			{
				// Get all the references, which will populate the metadata
				// appropriately. We will iterate over it so that we know
				// what the total count it.
				ApprenticeServerDocuments allReferencedFiles =
					apprenticeServerDocument.AllReferencedFiles;

				// We need to skip reading OLE links, as it appears inventor
				// regards this information as invalid.
				string tempLibPath = string.Empty;
				string tempLibraryPath = string.Empty;
				object tempIndices;
				object tempInvRevIDs;
				object tempCurrentPaths;
				bool skipOLELinks = true;
				apprenticeServerDocument._GetReferenceInfo(out tempLibPath, out tempLibraryPath, 
					out tempIndices, out tempInvRevIDs, 
					out tempCurrentPaths, skipOLELinks);

				// Iterate over the array to include the metadata for the OLE Links as well
				ReferencedOLEFileDescriptors refOLEs = 
					apprenticeServerDocument.ReferencedOLEFileDescriptors;

				int[] referenceIndices = tempIndices as int[];
				string[] apprenticeRefPaths = tempCurrentPaths as string[];
				if (refOLEs.Count == 0)
				{
					m_indices = referenceIndices;
					m_currentPaths = apprenticeRefPaths;
				}
				else
				{
					// OLE links are appended after the ordinary references, and their indices
					// restart at 0, so an index alone can repeat between the two groups.
					int totalRefs = referenceIndices.GetLength(0) + refOLEs.Count;
					int[] indices = new int[totalRefs];
					string[] paths = new string[totalRefs];
					int i = 0;
					for(; i < referenceIndices.GetLength(0); i++)
					{
						indices[i] = referenceIndices[i];
						paths[i] = apprenticeRefPaths[i];
					}
					for (int j = 0; j < refOLEs.Count; j++)
					{
						indices[i+j] = j;
						// The descriptor collection is 1-based, so slot j reads item j+1.
						paths[i+j] = refOLEs[j+1].FullFileName;
					}
					m_indices = indices;
					m_currentPaths = paths;
				}
				if (allReferencedFiles != null)
				{
					// The collection is fetched only so the engine fills in reference metadata; it
					// is released straight away.
					if (System.Runtime.InteropServices.Marshal.IsComObject(allReferencedFiles)) System.Runtime.InteropServices.Marshal.ReleaseComObject(allReferencedFiles);
					allReferencedFiles = null;
				}
			}
			public int RedirectionIndexFromFullFileName(string fullFileName)
			{
				// Paths are matched case-insensitively and the first match wins. -1 means the path
				// is not among the references.
				for (int i = 0; i < m_indices.GetLength(0); i++)
				{
					if (string.Compare(fullFileName, m_currentPaths[i], true) == 0)
						return m_indices[i];
				}
				return -1;
			}
		}

		// Gets the apprentice server component, creating it if it isn't already
		// created.
		private ApprenticeServerComponentClass Server
		{
			get
			{
				// If we already created the apprentice server component, return
				// that. Otherwise, create it and return it.
				if (m_apprenticeServer != null)
					return m_apprenticeServer;

				m_apprenticeServer = new ApprenticeServerComponentClass();

				// Cache out the projet file
				m_prevIPJFile = ProjectFile;

				return m_apprenticeServer;
			}
		}

		// Call Close and set the server to null and project file.
		private void ReleaseServer()
		{
			// See if the document is still open, and close it if so
			if (Doc != null)
				CloseDoc();

			// See if the server exists
			if (m_apprenticeServer != null)
			{
				// Restore the project file
				ProjectFile = m_prevIPJFile;
				m_apprenticeServer = null;
			}
		}

		// Gets the current opened document.
		private ApprenticeServerDocument Doc
		{
			get { return m_openDoc; }
		}
		#endregion

		public string DatabaseRevisionId
		{
			get
			{
				if (m_openDoc != null)
					return m_openDoc.DatabaseRevisionId;
				return string.Empty;
			}
		}

		/// <summary>
		/// Writes every property of the open document to the debug output. Throws if no document is
		/// open.
		/// </summary>
		public void DumpProps()
		{
			foreach (PropertySet set in m_openDoc.PropertySets)
			{
				IEnumerator propE = set.GetEnumerator();
				while (propE.MoveNext())
				{
					Property prop = propE.Current as Property;
					if (prop != null)
					{
						// This property is randomly assigned this error value. We don't
						// need it.
						if (prop.Name == "Thumbnail")
							continue;

						System.Diagnostics.Debug.WriteLine("Name      : " + prop.Name);
						System.Diagnostics.Debug.WriteLine("ID        : " + prop.PropId);
						System.Diagnostics.Debug.WriteLine("Value     : " + prop.Value);
						System.Diagnostics.Debug.WriteLine("Type      : " + prop.Type);
						System.Diagnostics.Debug.WriteLine("Expression: " + prop.Expression);
						System.Diagnostics.Debug.WriteLine("HasExp    : " + prop.HasExpression);
						System.Diagnostics.Debug.WriteLine("InSets    : " + prop.InSets);
						System.Diagnostics.Debug.WriteLine("RevisionVal: " + prop.RevisionNumber);
						System.Diagnostics.Debug.WriteLine("PropSetID : " + set.InternalName);
						System.Diagnostics.Debug.WriteLine(string.Empty);
					}
				}
			}
		}

		/// <summary>
		/// Only "Creation Date" in the design tracking set is mapped to a numeric id. Every other
		/// name is returned unchanged.
		/// </summary>
		private string ConvertPropId(string propSetId, string propId)
		{
			// When reading the design tracking set, the id may be passed in as a string name.
			// "Creation Date" is mapped to its numerical id.
			if (string.Compare(propSetId, "32853f0f-3444-11d1-9e93-0060b03c1ca6", true) == 0)
			{
				switch(propId)
				{
					case "Creation Date":
						return "4";
				}
			}
			return propId;
		}

		/// <summary>
		/// This Method actually reads the document and updates the property value specified.
		/// </summary>
		/// <param name="newValue">if Null to clear the property</param>
		public UpdatePropertyResult UpdateProperty(Connectivity.Services.Document.File.Property.Definition propDef,
			object newValue, bool bUpdateOnly, out string message)
		{
			string propId = this.ConvertPropId(propDef.PropertySetId, propDef.PropertyIdentifier);
			message = string.Empty;

			UpdatePropertyResult result = UpdatePropertyResult.FAILED_ADD_PROP;

			try
			{
				PropertySet propSets = null;
				bool bIsStandardProp = false;
				string clsidDefault = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}";
				try
				{
					// The incoming set id has no braces, while the set collection is keyed by the
					// braced form.
					string formatedPropSetId = @"{" + propDef.PropertySetId + @"}";
					if (String.Compare(formatedPropSetId, clsidDefault, true) == 0)
						bIsStandardProp = true;
					propSets = m_openDoc.PropertySets[formatedPropSetId];
				}
				catch
				{
					// If we fail getting a valid set, get the default
					propSets = m_openDoc.PropertySets[clsidDefault];
					bIsStandardProp = true;
				}
				if (propSets != null)
				{
					Property prop = null;
					int intPropId = 0;
					try
					{
						if (bIsStandardProp == false)
						{
							try
							{
								// It is critical to pass in this value as an int.
								intPropId = System.Convert.ToInt32(propId);
								prop = propSets.get_ItemByPropId(intPropId);
							}
							catch
							{
								// If this threws an exception, then we
								// need to get the property by name
								// This would fail on standard property sets because
								// you must get them by ID and not by name.
								prop = propSets.get_Item(propId);
							}
						}
						else
						{
						// We get standard property sets by name, not by prop id.
							prop = propSets.get_Item(propId);
						}
					}
					catch
					{
						prop = null;
					}

					if (prop == null)
					{	
						// only do this when you allow #Add
						if (!bUpdateOnly)
						{
							// When bUpdateOnly is true and the property is missing, nothing is
							// added, yet the method still reports SUCCESS.
							prop = propSets.Add(newValue, propDef.PropertyIdentifier, propDef.Id);
						}
					}
					else
					{
						// The result is raised before the assignment, so an exception from the
						// setter reports a value failure rather than an add failure.
						result = UpdatePropertyResult.FAILED_UPDATE_VALUE;
						prop.Value = newValue;
					}
				}
				else
				{
					return result;
				}
			}
			catch (Exception ex)
			{
				message = ex.Message;
				return result;
			}

			return UpdatePropertyResult.SUCCESS;
		}

		/// <summary>
		/// Clears property id 5 in the design tracking set and writes the sets to file. The set id
		/// is compared case-insensitively here, but case-sensitively in UpdatePartNumber.
		/// </summary>
		public void ResetPartNumber(string newName)
		{
			Property prop;
			foreach (PropertySet propSets in m_openDoc.PropertySets)
			{
				if(string.Compare(propSets.InternalName, @"{32853F0F-3444-11D1-9E93-0060B03C1CA6}",true) == 0)
				{
					prop = propSets.get_ItemByPropId(5);
					if (prop == null)
						break;
					prop.Value = string.Empty;
					m_openDoc.PropertySets.FlushToFile();
					break;
				}
			}
		}

		public bool UpdatePartNumber(string newPartNumber)
		{
			bool bSuccess = false;
			Property prop;
			foreach (PropertySet propSets in m_openDoc.PropertySets)
			{
				if(string.Compare(propSets.InternalName, @"{32853F0F-3444-11D1-9E93-0060B03C1CA6}") == 0)
				{
					prop = propSets.get_ItemByPropId(5);
					if (prop == null)
						break;
					prop.Value = newPartNumber;
					m_openDoc.PropertySets.FlushToFile();
					bSuccess = true;
					break;
				}
			}
			return bSuccess;
		}

		/// <summary>
		/// Files that need migrating are refused before any change. The document is saved even when
		/// no link was broken.
		/// </summary>
		public bool BreakConfigMemberLink()
		{
            if (Doc.NeedsMigrating)
                throw new Exception(string.Format(Utilities.ResourceUtil.GetString("fileNeedsToBeMigrated"),
                                                  System.IO.Path.GetFileName(Doc.File.FullFileName)));
			bool bBroken = false;

			AssemblyComponentDefinition asmDef = m_openDoc.ComponentDefinition
				as AssemblyComponentDefinition;
			if (asmDef != null)
			{
				if (asmDef.IsiAssemblyMember && asmDef.iAssemblyMember != null)
				{
					asmDef.iAssemblyMember.BreakLinkToFactory();
					bBroken = true;
				}
			}
			else
			{
				PartComponentDefinition partDef = m_openDoc.ComponentDefinition
					as PartComponentDefinition;
				if ((partDef != null) && (partDef.IsiPartMember) && (partDef.iPartMember != null))
				{
					partDef.iPartMember.BreakLinkToFactory();
					bBroken = true;
				}
			}

			SaveDoc();

			return bBroken;
		}

		/// <summary>
		/// Returns an empty string on success, otherwise a localized message. Only the first row
		/// whose name matches case-insensitively is considered, and the document is saved in every
		/// case.
		/// </summary>
		public string UpdateMemberName(string oldMemberName, string newMemberName)
		{
            if (Doc.NeedsMigrating)
                throw new Exception(string.Format(Utilities.ResourceUtil.GetString("fileNeedsToBeMigrated"),
                                                  System.IO.Path.GetFileName(Doc.File.FullFileName)));
			string failure = string.Empty;
			bool bModifiedRow = false;
			AssemblyComponentDefinition asmDef = m_openDoc.ComponentDefinition
				as AssemblyComponentDefinition;
			if (asmDef != null)
			{
				if (asmDef.IsiAssemblyFactory && asmDef.iAssemblyFactory != null)
				{
					foreach (iAssemblyTableRow row in asmDef.iAssemblyFactory.TableRows)
					{
						if (string.Compare(row.DocumentName, oldMemberName, true) == 0)
						{
							if (row.DocumentNameModifiable)
							{
								row.DocumentName = newMemberName;
								bModifiedRow = true;
								break;
							}
							else
							{
								failure = Utilities.ResourceUtil.Format("RowNameNotModifiable",
									row.MemberName);
								break;
							}
                        }
					}
				}
			}
			else
			{
				PartComponentDefinition partDef = m_openDoc.ComponentDefinition
					as PartComponentDefinition;
				if ((partDef != null) && (partDef.IsiPartFactory) && (partDef.iPartFactory != null))
				{
					foreach (iPartTableRow row in partDef.iPartFactory.TableRows)
					{
						if (string.Compare(row.PartName, oldMemberName, true) == 0)
						{
							if (row.PartNameModifiable)
							{
								row.PartName = newMemberName;
								bModifiedRow = true;
								break;
							}
							else
							{
								failure = Utilities.ResourceUtil.Format("RowNameNotModifiable",
									row.PartName);
								break;
							}
						}
					}
				}
			}
			// This overwrites any earlier failure message, so a locked row reports oldMemberName
			// instead of the row's own name.
			if (!bModifiedRow)
			{
				failure = Utilities.ResourceUtil.Format("RowNameNotModifiable", oldMemberName);
			}

			SaveDoc();

			return failure;
		}

		public string DocDisplayName
		{
			get { return m_openDoc.DisplayName; }
		}

		/// <summary>
		/// Factory and member files always go by the engine's own NeedsMigrating flag. Other files
		/// count as current when the engine is major version 10 SP2 or later and the file was saved
		/// by 5.3 or later.
		/// </summary>
		public bool DocNeedsMigrating
		{
			get
			{
				// Is it an FMP?
				bool TestPredefined = false;
				try
				{
					AssemblyComponentDefinition asmDef = m_openDoc.ComponentDefinition
						as AssemblyComponentDefinition;
					if (asmDef != null)
					{
						if ((asmDef.IsiAssemblyMember) || (asmDef.IsiAssemblyFactory))
							TestPredefined = true;
					}
					else
					{
						PartComponentDefinition partDef = m_openDoc.ComponentDefinition
							as PartComponentDefinition;
						if (partDef != null)
						{
							if ((partDef.IsiPartFactory) || (partDef.IsiPartMember))
								TestPredefined = true;
						}
					}
				}
				catch
				{
					TestPredefined = false;
				}

				if (TestPredefined == false)
				{
					// Determine what is being opened against - Vault? / Inventor?
					if (InventorVersion > 10 || (InventorVersion == 10 && Server.SoftwareVersion.ServicePack >= 2))
					{
						// If it is an Inventor 5.3 or greater file, it does not
						// need migrating
						if (Doc.SoftwareVersionSaved.Major > 5 ||
							(Doc.SoftwareVersionSaved.Major == 5 && Doc.SoftwareVersionSaved.ServicePack >= 3))
						{
							return false;
						}
					}
				}

				return Doc.NeedsMigrating;
			}
		}

		public string DocFileName
		{
			get
			{
				if (Doc != null)
					return Doc.FullFileName;
				else
					return null;
			}
		}

		public string WorkSpace
		{
			get { return Server.FileLocations.Workspace; }
		}

		public bool IsInventorDWG(string fullFileName)
		{
			return ((InventorVersion >= 12) && Server.FileManager.IsInventorDWG(fullFileName));
		}

		/// <summary>
		/// Opens the document specified
		/// </summary>
		/// <param name="docName">the file to open
		/// </param>
		public void OpenDoc(string docName)
        {
			// Only one document may be open at a time. Opening a new one also drops the reference
			// cache, so it is rebuilt for that document.
			if (m_openDoc != null)
				throw new Exception(Utilities.ResourceUtil.GetString("renameOpenTwoApprenticeDocs"));
			m_openDoc = Server.Open(docName);
			m_rfCache = null;
		}

		/// <summary>
		/// Closes the document
		/// </summary>
		public void CloseDoc()
        {
			// Close the document
			Server.Close();

			// Release the document
			if (Marshal.IsComObject(m_openDoc)) Marshal.ReleaseComObject(m_openDoc);
			m_openDoc = null;
        }

		/// <summary>
		/// Returns the folder of toUri relative to fromUri, or an empty string when none should be
		/// stored. Example: project C:\P\a.ipj and file C:\P\sub\x.ipt give "sub". A file directly
		/// in C:\P gives ".\". A file outside C:\P gives an empty string.
		/// </summary>
		private string MakeRelativePathWithoutBackingUp(Uri fromUri, Uri toUri)
		{
			Uri relativeUri = fromUri.MakeRelativeUri(toUri);
			if (relativeUri.OriginalString == toUri.AbsolutePath)
				return string.Empty;
			// Have to convert back to relative path and deal with unescaped
			// characters
			string retVal = Uri.UnescapeDataString(relativeUri.OriginalString);
			// We don't want paths referred to in a project file above the
			// project workspace path
			if (retVal.StartsWith(".."))
				return string.Empty;
			// The relative path will be say sub.xml relative to c:\Files.
			// In order to make it maybe sub.xml, we would need c:\Files\Files.
			// Inventor can't handle this, so don't store this in the case of
			// the toUri being in some folder of the fromUri
			if (retVal.IndexOf('/') == -1)
				return @".\";
			// We don't want the Uri version of a path, 
			// but instead the Windows (.NET) version of it
			retVal = retVal.Replace('/', '\\');
			// Remove the filename at the end, as we exclude it.
			retVal = retVal.Substring(0, retVal.LastIndexOf('\\'));
			return retVal;
		}
		/// <summary>
		/// Saves the redirection info for the open document in the project file
		/// </summary>
		public void SaveRedirectionInfo()
		{
			// Build up a list of references that are different than the
			// original.
			List<ReferenceFileCacheEntry> redirectedFiles =
				new List<ReferenceFileCacheEntry>();
			if (m_rfCache != null)
			{
				foreach (ReferenceFileCacheEntry entry in m_rfCache)
				{
					if (entry.NewFullFileName == null)
						continue;
					if (entry.OriginalFullFileName != entry.NewFullFileName)
						redirectedFiles.Add(entry);
				}
			}
			if (redirectedFiles.Count == 0)
				return;

			// Add redirections
			string ss = this.RedirectionInfo;
			RedirectionsOuterTag outerRedirections;
			if (ss != string.Empty)
			{
				XmlSerializer xs = new XmlSerializer(typeof(RedirectionsOuterTag));
				StringReader sr = new StringReader(ss);
				outerRedirections = (RedirectionsOuterTag) xs.Deserialize(sr);
			}
			else
			{
				outerRedirections = new RedirectionsOuterTag();
			}
			// Set the last save revision id
			outerRedirections.LastSave = new LastSave();
			outerRedirections.LastSave.RevisionID = this.DatabaseRevisionId;
			// Set the old loc
			outerRedirections.OldLoc = new Location();
			outerRedirections.OldLoc.FullPath = m_openDoc.FullFileName;
			string rp = MakeRelativePathWithoutBackingUp(
                (new Uri(this.ProjectFile)), new Uri(outerRedirections.OldLoc.FullPath));
			if (rp != string.Empty)
			{
				outerRedirections.OldLoc.RelativePath = rp;
			}
			// Old and new location share the same object, so the document's own location is
			// recorded as unchanged.
			outerRedirections.NewLoc = outerRedirections.OldLoc;
			// Set up the new loc
			if (outerRedirections.DatabaseRedirections == null)
			{
				outerRedirections.DatabaseRedirections = new Redirections();
				outerRedirections.DatabaseRedirections.Redirection = 
					new List<Redirection>();
			}
			if (outerRedirections.DocumentRedirections == null)
			{
				outerRedirections.DocumentRedirections = new Redirections();
				outerRedirections.DocumentRedirections.Redirection =
					new List<Redirection>();
			}
			// Foreach redirected file,
			// find the redirection
			foreach (ReferenceFileCacheEntry entry in redirectedFiles)
			{
				Redirection r = outerRedirections.FindRedirectionByIndex(
					entry.RedirectionIndex, entry.IsDatabaseRedirection);
				if (r != null)
				{
					r.NewLoc.FullPath = entry.NewFullFileName;
					rp = MakeRelativePathWithoutBackingUp(new Uri(this.ProjectFile),
						new Uri(entry.NewFullFileName));
					if (rp != string.Empty)
					{
						r.NewLoc.RelativePath = rp;
					}
					continue;
				}
				// Otherwise, add a redirection
				Redirection newr = new Redirection();
				newr.Index = entry.RedirectionIndex;
				newr.OldLoc = new Location();
				newr.OldLoc.FullPath = entry.OriginalFullFileName;
				rp = MakeRelativePathWithoutBackingUp(new Uri(this.ProjectFile),
					new Uri(entry.OriginalFullFileName));
				if (rp != string.Empty)
				{
					newr.OldLoc.RelativePath = rp;
				}
				newr.NewLoc = new Location();
				newr.NewLoc.FullPath = entry.NewFullFileName;
				rp = MakeRelativePathWithoutBackingUp(new Uri(this.ProjectFile),
					new Uri(entry.NewFullFileName));
				if (rp != string.Empty)
				{
					newr.NewLoc.RelativePath = rp;
				}
				if (entry.IsDatabaseRedirection)
					outerRedirections.DatabaseRedirections.Redirection.Add(newr);
				else
					outerRedirections.DocumentRedirections.Redirection.Add(newr);
			}

			// Save to the document
			string newRedStr =
				CustomXmlSerialization.SerializeToString(outerRedirections);
			RedirectionInfo = newRedStr;
		}

		/// <summary>
		/// Must call this method after modifying any redirections 
		/// or if simply updating database properties
		/// (so that the save routines won't require a late binding to an
		/// optional method of Document.File in V12).
		/// </summary>
		private void SaveDoc()
		{
			if (m_openDoc == null)
				throw new Exception(Utilities.ResourceUtil.GetString("renameNoDocToSave"));

			FileSaveAs saveAs = Server.FileSaveAs;
			string name = m_openDoc.FullFileName;
			saveAs.AddFileToSave(m_openDoc, name);
			saveAs.ExecuteSave();
		}

		/// <summary>
		/// Pass through method to the ApprenticeServerDocument.
		/// </summary>
		public void FlushDocProperties()
		{
			if (m_openDoc != null)
				m_openDoc.PropertySets.FlushToFile();
		}

		/// <summary>
		/// Gets and sets the current binding project file
		/// </summary>
		public string ProjectFile
		{
			get
			{
				FileLocations fileLocations = Server.FileLocations;
				return fileLocations.FileLocationsFile;
			}
			set
			{
				FileLocations fileLocations = Server.FileLocations;
				fileLocations.FileLocationsFile = value;
				// This call is required.
				fileLocations._ApplyCurrentSettings();
			}
		}

		public string GetProjectVaultFolder()
		{
			FileLocations fileLocations = Server.FileLocations; ;
			string physicalPath = string.Empty;
			string vaultPath = string.Empty;
			string wsVaultPath = string.Empty;
			string invVaultPath = string.Empty;
			fileLocations.GetVaultData(out physicalPath, out vaultPath,
				out wsVaultPath, out invVaultPath);
			return wsVaultPath;
		}

		public void SetProjectVaultFolder(string vaultFolder)
		{
			FileLocations fileLocations = Server.FileLocations; ;
			string physicalPath = string.Empty;
			string vaultPath = string.Empty;
			string wsVaultPath = string.Empty;
			string invVaultPath = string.Empty;
			fileLocations.GetVaultData(out physicalPath, out vaultPath,
				out wsVaultPath, out invVaultPath);
			fileLocations.SetVaultData(physicalPath, vaultPath,
				vaultFolder, invVaultPath);
		}

		/// <summary>
		/// Gets the list of libraries known to the project.
		/// The first lib is always the Content Center.
		/// </summary>
		public void Libraries(out int numLibs, ref System.Array libNamesArray, ref System.Array libPathsArray)
		{
			FileLocations fileLocations = Server.FileLocations;
			fileLocations.Libraries(out numLibs, ref libNamesArray, ref libPathsArray);
		}

		public string GetLibraryVault(string libName)
		{
			FileLocations fileLocations = Server.FileLocations;
			return fileLocations._GetLibraryVault(libName);
		}

		/// <summary>
		/// The first library is treated as the content center: only its path and vault are updated.
		/// Any other label is removed and added again with the new path before its vault is set.
		/// </summary>
		public void SetLibrary(string label, string physPath, string vaultPath)
		{
			string ccLibName = ContentCenterLibraryName;

			if (label.ToLower() == ccLibName.ToLower())
			{
				// Set the content center library and then save the project file
				FileLocations fileLocations = Server.FileLocations;
				fileLocations.ContentCenterPath = physPath;
				fileLocations._SetLibraryVault(ccLibName, vaultPath);
				fileLocations._ApplyCurrentSettings();
			}
			else
			{
				FileLocations fileLocations = Server.FileLocations;
				fileLocations.RemoveLibrary(label);
				fileLocations.AddLibrary(label, physPath);
				fileLocations._SetLibraryVault(label, vaultPath);
				fileLocations._ApplyCurrentSettings();
			}
		}

		private string ContentCenterLibraryName
		{
			get
			{
				int numLibs = 0;
				String[] defaultLibNames = new String[] { };
				String[] defaultLibPaths = new String[] { };
				Array libraryNamesArray = defaultLibNames;
				Array libraryPathsArray = defaultLibPaths;
				FileLocations fileLocations = Server.FileLocations;
				fileLocations.Libraries(out numLibs, ref libraryNamesArray, ref libraryPathsArray);
				// Content Center is always the first library
				return libraryNamesArray.GetValue(0).ToString();
			}
		}

		private int GetReferencedFileCount()
		{
			// Engine versions 10 and below expose the descriptors on the document; later versions
			// expose them on its File.
			if (this.InventorVersion > 10)
				return Doc.File.ReferencedFileDescriptors.Count;
			else
				return Doc.ReferencedFileDescriptors.Count;
		}

		private string GetCacheReferencedFileName(int index)
		{
			if (m_rfCache == null)
			{
				FillCachedRefFiles();
			}
			// index is 1-based, to match the descriptor collections.
			return m_rfCache[index-1].FullFileName;
		}

		public ArrayList GetCacheReferencedFiles()
		{
			if (m_rfCache == null)
			{
				FillCachedRefFiles();
			}
			ArrayList arList = new ArrayList(m_rfCache.Count);
			foreach (ReferenceFileCacheEntry cache in m_rfCache)
			{
				arList.Add(cache.FullFileName);
			}
			return arList;
		}

		/// <summary>
		/// The cache keeps the order of the descriptor collection, which is what gives positions to
		/// the 1-based index of Get/SetCacheReferencedFileName.
		/// </summary>
		private void FillCachedRefFiles()
		{
			m_rfCache = new List<ReferenceFileCacheEntry>();
			ReferenceInfo rInfo = new ReferenceInfo(Doc);
			IEnumerable referencedFileDescriptors = (InventorVersion <= 10) ?
				(IEnumerable)Doc.ReferencedFileDescriptors :
				(IEnumerable)Doc.File.ReferencedFileDescriptors;
			foreach (object referencedFileDescriptorObj in referencedFileDescriptors)
			{
				bool isDatabaseRedirection;
				string fullFileName;
				if (InventorVersion <= 10)
				{
					ReferencedFileDescriptor referencedFileDescriptor =
						referencedFileDescriptorObj as ReferencedFileDescriptor;
					isDatabaseRedirection =
						(referencedFileDescriptor.DocumentType != DocumentTypeEnum.kForeignModelDocumentObject);
					fullFileName = referencedFileDescriptor.FullFileName;
				}
				else
				{
					FileDescriptor referencedFileDescriptor =
						referencedFileDescriptorObj as FileDescriptor;
					isDatabaseRedirection =
						(referencedFileDescriptor.ReferencedFileType !=
						ReferencedFileTypeEnum.kDocumentFileType);
					fullFileName = referencedFileDescriptor.FullFileName;
				}
				int redirectionIndex =
					rInfo.RedirectionIndexFromFullFileName(fullFileName);
				m_rfCache.Add(
					new ReferenceFileCacheEntry(fullFileName,
						isDatabaseRedirection,
						redirectionIndex));
			}
		}
		
		public void SetCacheReferencedFileName(int index, string newName)
		{
			if (m_rfCache == null)
			{
				FillCachedRefFiles();
			}
			ReferenceFileCacheEntry cache = m_rfCache[index - 1];
			cache.NewFullFileName = newName;
		}

		/// <summary>
		/// Gets and sets the redirection info that the current open document is using.
		/// </summary>
		private string RedirectionInfo
		{
			get
			{
				if (m_openDoc == null)
					return string.Empty;

				string s;
				// From version 12 on, the engine stores redirection info itself. Earlier versions
				// read and write a stream in the file directly. A null value is treated as an
				// empty string.
				if (InventorVersion >= 12)
				{
					s = m_openDoc.RedirectionInfo;
				}
				else
				{
					s = InvRedirectsStreamUtil.InvRedirectsStreamHelper.ReadRedirectsStream(
						m_openDoc.FullFileName);
				}

				if (s == null)
					s = string.Empty;
				return s;
			}
			set
			{
				if (m_openDoc == null)
					return;

				string val = value;
				if (val == null)
					val = string.Empty;
				if (InventorVersion >= 12)
				{
					m_openDoc.RedirectionInfo = val;
				}
				else
				{
					InvRedirectsStreamUtil.InvRedirectsStreamHelper.WriteRedirectsStream(
						m_openDoc.FullFileName, val);
				}
			}
		}

		public long InventorVersion
		{
			get
			{
				SoftwareVersion version = Server.SoftwareVersion;
				return version.Major;
			}
		}
				
		/// <summary>
		/// The numbers have no order meaning; callers should compare with SUCCESS.
		/// </summary>
		public enum UpdatePropertyResult
		{
			FAILED_UPDATE_VALUE = 0,
			FAILED_ADD_PROP = 1,
			FAILED_WRITE_FILE = 2,
			READONLY = 4,
			SUCCESS = 3

		}

		#region IDisposable Members

		public void Dispose()
		{
			ReleaseServer();
		}

		#endregion
	}
}
