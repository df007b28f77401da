/*
 * Fixes up references when files move. GatherReferences builds a map of old references for the
 * moving files, and UpdateReferences reads that map later, so the gather step must run first on
 * the same instance. Validity checks block moving an ACE project file apart from its dependents,
 * and CanUpdateReferences(opNode) also refuses when a differently moving child with an AutoCAD or
 * untyped link cannot be fixed. Most other hooks return fixed answers.
 */
using System;
using System.Collections;
using System.IO;

using Connectivity.Explorer.Document;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class MoveExtensionHandler : IMoveExtensionHandler
	{
		public MoveExtensionHandler()
		{
		}

		public bool FileNeedsUpdateReferences(FileVersion.Path vp)
		{
			return false;
		}

		public bool ParentNeedsUpdateReferences(FileVersion.Path parentVp, string selectFolder)
		{
			return true;
		}

		public ArrayList GatherAdditionalDependencies(ArrayList moveDependencies, string targetFolder, out string restriction)
		{
			restriction = String.Empty;
			return new ArrayList();
		}

		public bool GatherReferences(ArrayList filesList, IProgressNotifier progressNotifier, out ArrayList results)
		{
			results = new ArrayList();
			// A fresh map on each gather keeps references from an earlier move out of this one,
			// and UpdateReferences works from whatever this call fills in.
			m_oldRefMap = new Hashtable();
			
			// Setting NumFiles will be used for sending progress notifications when resolving names, even though we don't actually
			// show progress for GatherReferences.
			progressNotifier.NumFiles = (filesList.Count*2);
			return FixReferenceUtils.SetupReferenceReplacements(m_oldRefMap, filesList, results, progressNotifier);
		}

		public bool UpdateReferences(ArrayList filesList, IProgressNotifier progressNotifier, out ArrayList results)
		{
			results = new ArrayList();
			// Unlike the gather step, progress here counts each file once.
			progressNotifier.NumFiles = filesList.Count;
			return FixReferenceUtils.UpdateAllReferences(m_oldRefMap, filesList, results, progressNotifier);
		}

		public void GetVaultMoveRestrictions(ArrayList filesList, Folder targetFolder, bool shareFile, ArrayList restrictions)
		{
		}

		public bool PostVaultMove(FileVersion fv, Folder sourceFolder, Folder destFolder)
		{
			return false;
		}
		
		public bool IsPrecheckRequired(string fileName)
		{
			return false;
		}

		public string GetMoveRestrictions(FileVersion fv, string fullFileName)
		{
			return string.Empty;
		}

		public string IsTargetLocationValid(Folder targetFolder)
		{
			return string.Empty;
		}

		public void CheckMoveValidity(ArrayList opNodes, ArrayList issues)
		{
			CheckForAceProjectFiles(opNodes, issues);
		}

		private void CheckForAceProjectFiles(ArrayList opNodes, ArrayList issues)
		{
			// Only the first mismatch is reported: one issue is added and the whole scan ends,
			// even if later nodes also mismatch.
			foreach (PluginOperationNode opNode in opNodes)
			{
				if (FixReferenceUtils.IsAceProjectFile(opNode.FileVersion.Name))
				{
					foreach (PluginVersionDependency dependency in opNode.ChildDependencies)
					{
						if (opNode.OperationType != dependency.OperationNode.OperationType)
						{
							issues.Add(Utilities.ResourceUtil.GetString("moveAceFolder"));
							return;
						}
					}
				}
			}
		}

		private bool ParentHasNonFixableReferences(PluginOperationNode opNode)
		{
			foreach (PluginVersionDependency childDepency in opNode.ChildDependencies)
			{
				// A child counts only when it moves under a different operation and its link is
				// AutoCAD or untyped; other link kinds are ignored here.
				if ((opNode.OperationType != childDepency.OperationNode.OperationType) &&
					(childDepency.LinkType == "AutoCAD" ||
					childDepency.LinkType == String.Empty))
				{
					if (!FixReferenceUtils.IsFixableDependent(opNode.FileVersion.Name, childDepency.OperationNode.FileVersion.Name))
						return true;
				}
			}
			return false;
		}


		public bool CanUpdateReferences()
		{
			// No implementation
			return true;
		}

		public bool CanUpdateReferences(PluginOperationNode opNode)
		{
			if (ParentHasNonFixableReferences(opNode))
				return false;

			// Reuses the ACE project check on a one-node list, and any issue it reports makes the
			// answer false.
			ArrayList issues = new ArrayList();
			ArrayList arOpNodes = new ArrayList();
			arOpNodes.Add(opNode);
			CheckForAceProjectFiles(arOpNodes, issues);

			return (issues.Count == 0);
		}

		/// <summary>
		/// Old-reference map passed from GatherReferences to UpdateReferences; it is null until the
		/// first gather.
		/// </summary>
		private Hashtable m_oldRefMap;
	}
}
