/*
 * Stores, compares, copies and reads associations between file iterations through the database.
 * Each method builds a Director from a procedure-name constant and its arguments, registers one
 * builder per result set in a fixed order, and calls Execute. The readers that take three result
 * sets expect them in a fixed order: files first, then dependencies, then attachments. They index
 * the files by iteration id and keep only associations whose two ends both appear among those
 * files. Writes validate the whole input before the first insert, and then add dependencies before
 * attachments.
 */
using System;
using Connectivity.Core.DataAccess;
using Connectivity.Core.DataAccess.Builders;
using Connectivity.Core.Exceptions;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for Dependencies.
	/// </summary>
	public class Dependencies
	{
		#region SP_CALLS
		/// <summary>
		/// Procedure names passed as the first Director argument. Each method uses exactly one of
		/// them.
		/// </summary>
		const string ADD_FILEASSOCIATION_SP				= "AddFileAssociation";
		const string GET_FILEASSOCIATIONS_BY_PARENT_SP	= "GetFileAssociationsByParent";
		const string DELETE_FILEASSOCIATIONS_SP			= "DeleteFileAssociations";
		const string COPY_FILEASSOCIATIONS_SP			= "CopyFileAssociations";
		const string GET_FILEASSOCIATION_RESTRICTIONS_SP= "GetFileAssociationRestrictions";
		const string GET_FILEASSOCIATIONS_SP			= "GetFileAssociations";
		const string GET_FILESASSOCIATIONS_SP			= "GetFilesAssociations";
		const string GET_LATEST_FILEASSOCIATIONS_SP		= "GetLatestFileAssociations";
		#endregion

		public Dependencies()
		{
		}

		/// <summary>
		/// Adds dependency and attachment links from one parent iteration. The id arrays and the
		/// source arrays are parallel: index k of depSources belongs to depFileIterIds[k], and the
		/// same holds for the attachment pair.
		/// </summary>
		public static void AddFileAssociations(long parentFileIterationId, long[] depFileIterIds, string[] depSources,
			long[] atchFileIterIds, string[] atchSources, DateTime createDate, long createUserId)
		{
			// Null arrays count as length 0, so the caller may pass null for either group.
			int depLength = null != depFileIterIds ? depFileIterIds.Length : 0;
			int depSourceLength = null != depSources ? depSources.Length : 0;
			int atchLength = null != atchFileIterIds ? atchFileIterIds.Length : 0;
			int atchSourceLength = null != atchSources ? atchSources.Length : 0;

			// Nothing to insert. So return.
			if ((depLength + atchLength) == 0)
				return;

			// A mismatch throws before anything is written. For example, two dependency ids with
			// one source fails here.
			if ((depLength != depSourceLength) || (atchLength != atchSourceLength))
				throw new DocumentException(DocServiceErrCodes.PARENT_CHILD_ATTACHMENT_SRC_COUNT_MISMATCH);

			// Check whether parent has been add as itself child or attachment
			for (int i = 0; i < depLength; i++)
			{
				// Linking a parent to itself, either as a dependency or as an attachment, throws
				// before any insert.
				if (parentFileIterationId == depFileIterIds[i])
					throw new DocumentException(DocServiceErrCodes.FILE_ASSOCIATION_RECURSIVE_DEPENDENCY);
			}
			for (int i = 0; i < atchLength; i++)
			{
				if (parentFileIterationId == atchFileIterIds[i])
					throw new DocumentException(DocServiceErrCodes.FILE_ASSOCIATION_RECURSIVE_DEPENDENCY);
			}

			// Dependencies go in first, then attachments. Either call returns immediately for a
			// null or empty array, so parent 10 with deps [11, 12] and null attachments makes two
			// insert calls.
			AddFileAssociations(parentFileIterationId, depFileIterIds, depSources, createDate, createUserId, false);
			AddFileAssociations(parentFileIterationId, atchFileIterIds, atchSources, createDate, createUserId, true);
		}

		/// <summary>
		/// Internal to handle child/attachments separately
		/// </summary>
		private static void AddFileAssociations(long parentFileIterationId, long[] depFileIterIds, string[] depSources, DateTime createDate, long createUserId, bool isAttach)
		{
			// Runs one Director call per id and stops at the first id that throws.
			if (depFileIterIds == null || depFileIterIds.Length == 0)
				return;

			for (int i=0; i < depFileIterIds.Length; i++)
			{
				// The flag is true for a dependency and false for an attachment.
				Director director = new Director(ADD_FILEASSOCIATION_SP, createDate, createUserId, parentFileIterationId, depFileIterIds[i], !isAttach, depSources[i]);
				Int32Builder builder = new Int32Builder();
				director.AddResultSetBuilder(builder);
				director.Execute();
				
				// The procedure returns one integer. 0 means success and 1 raises CHILD_DELETED.
				// The switch takes no action for any other value.
				int ret = (int) builder.Array[0];
				switch (ret)
				{
					case 0:
						break;
					case 1:		//File Iteration not found
						throw new DocumentException(DocServiceErrCodes.CHILD_DELETED);
				}
			}
		}

		public static void DeleteFileAssociations(long fileIterationId)
		{
			Director director = new Director(DELETE_FILEASSOCIATIONS_SP, fileIterationId);
			director.Execute();
		}

		public static void CopyFileAssociations(long srcFileIterationId, long dstFileIterationId, long createUserId, DateTime createDate)
		{
			Director director = new Director(COPY_FILEASSOCIATIONS_SP, srcFileIterationId, dstFileIterationId, createUserId, createDate);
			director.Execute();
		}

		/// <summary>
		/// Reports whether the proposed dependency and attachment ids differ from those stored for
		/// the parent. The comparison ignores order.
		/// </summary>
		public static bool FileAssociationsChanged(long parentFileIterationId, long[] depFileIterIds, long[] atchFileIterIds)
		{
			System.Collections.ArrayList depends = new System.Collections.ArrayList();
			System.Collections.ArrayList attachments = new System.Collections.ArrayList();
			//get previous file associations
			GetFileAssociationsByParentId(parentFileIterationId, ref depends, ref attachments);

			//first compare counts of dependencies and attachments
			int depLength = depFileIterIds == null ? 0 : depFileIterIds.Length;
			int atchLength = atchFileIterIds == null ? 0 : atchFileIterIds.Length;
			int dependCount = depends == null ? 0 : depends.Count;
			int attachCount = attachments == null ? 0 : attachments.Count;

			// Different counts mean a change without comparing ids. For example, one stored
			// dependency against two proposed returns true.
			if (depLength != dependCount || atchLength != attachCount)
				return true;	//no update but counts are different e.g. new dependency added
			if (depLength == 0 && atchLength == 0)
				return false;	//both counts are 0, no associations, nothing to update
			//check dependencies
			if (depLength > 0)
			{
				// Both sides are copied and sorted, then compared position by position. Stored [5,
				// 3] and proposed [3, 5] both sort to [3, 5], so no change is reported. Duplicates
				// must match in number too.
				long[] dependIds = new long[dependCount];
				System.Array.Copy(depFileIterIds,dependIds, dependCount);
				long[] mydependIds = new long[dependCount];
				for (int i = 0; i < dependCount; i++)
					mydependIds[i] = ((FileAssociationBase) depends[i]).ToId;
				System.Array.Sort(dependIds);
				System.Array.Sort(mydependIds);
				for (int i = 0; i < depLength; i++)
				{
					if (dependIds[i] != mydependIds[i])
						return true;
				}
			}
			//check attachments
			if (atchLength > 0)
			{
				// The sort happens on copies, so the caller's array keeps its order.
				long[] attachIds = new long[atchLength];
				System.Array.Copy(atchFileIterIds,attachIds, atchLength);
				long[] myattachIds = new long[attachCount];
				for (int i = 0; i < attachCount; i++)
					myattachIds[i] = ((FileAssociationBase) attachments[i]).ToId;
				System.Array.Sort(attachIds);
				System.Array.Sort(myattachIds);
				for (int i = 0; i < atchLength; i++)
				{
					if (attachIds[i] != myattachIds[i])
						return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Replaces both ref lists with the builders' results. The first result set fills depends
		/// and the second fills attachments, so the registration order must match the procedure's
		/// output order.
		/// </summary>
		private static void GetFileAssociationsByParentId(long fileVersionId, ref System.Collections.ArrayList depends, ref System.Collections.ArrayList attachments)
		{
			Director director = new Director(GET_FILEASSOCIATIONS_BY_PARENT_SP, fileVersionId);
			Builder depBuilder = new FileAssociationBaseBuilder();
			Builder attachBuilder = new FileAssociationBaseBuilder();
			director.AddResultSetBuilder(depBuilder);
			director.AddResultSetBuilder(attachBuilder);

			director.Execute();

			depends = depBuilder.Array;
			attachments = attachBuilder.Array;
		}

		/// <summary>
		/// Appends the restrictions for one parent/child pair to the caller's list. A null list
		/// returns without querying the database.
		/// </summary>
		public static void GetFileAssociationRestrictions(long parentId, long childId, System.Collections.ArrayList restrictions)
		{
			if (restrictions == null)
				return;

			Director director = new Director(GET_FILEASSOCIATION_RESTRICTIONS_SP, parentId, childId);
			Builder builder = new DependencyRestrictionBuilder();
			director.AddResultSetBuilder(builder);
			director.Execute();
			restrictions.AddRange(builder.Array);
		}

		/// <summary>
		/// Makes one database call per dependency id and then one per attachment id, with all
		/// results gathered in one list. Null arrays are skipped.
		/// </summary>
		public static void GetFileAssociationRestrictions(long parentId, long[] dependFileIterIds, long[] attachFileIterIds, System.Collections.ArrayList restrictions)
		{
			//dependent children
			if (dependFileIterIds != null)
			{
				foreach (long depChildId in dependFileIterIds)
				{
					GetFileAssociationRestrictions(parentId, depChildId, restrictions);
				}
			}

			//attachments			
			if (attachFileIterIds != null)
			{
				foreach (long attachId in attachFileIterIds)
				{
					GetFileAssociationRestrictions(parentId, attachId, restrictions);
				}
			}
		}

		/// <summary>
		/// Returns FileAssociation objects around one file, each pairing an association with its
		/// resolved From and To files.
		/// </summary>
		public static System.Collections.ArrayList GetFileAssociationsById(long fileId, AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{

			// The relation becomes two flags. Parents gives (true, false), Children gives (false,
			// true) and All gives (true, true). The site name comes last.
			Director director = new Director(GET_FILEASSOCIATIONS_SP, fileId, (relation == AssociationRelationEnum.Parents || relation == AssociationRelationEnum.All), (relation == AssociationRelationEnum.Children || relation == AssociationRelationEnum.All), 
				recurse, includeHidden, Connectivity.Core.DataAccess.Sites.GetSiteName());
			Builder fileBuilder = new FileBuilder();
			Builder depBuilder = new FileAssociationBaseBuilder();
			Builder attachbuilder = new FileAssociationBaseBuilder();
			director.AddResultSetBuilder(fileBuilder);
			director.AddResultSetBuilder(depBuilder);
			director.AddResultSetBuilder(attachbuilder);
			director.Execute();

			System.Collections.ArrayList list = new System.Collections.ArrayList();
			// Create file hash for fast lookup.
			System.Collections.Hashtable fileHash = new System.Collections.Hashtable();
			// Hashtable.Add throws ArgumentException on a repeated key, so the file result set
			// must not repeat a FileIterationId.
			foreach (File file in fileBuilder.Array)
				fileHash.Add(file.FileIterationId, file);

			foreach (FileAssociationBase dep in depBuilder.Array)
			{
				// An association is dropped when either end is missing from the returned files.
				if (fileHash.ContainsKey(dep.FromId) && fileHash.Contains(dep.ToId))
					list.Add(new FileAssociation(dep, (File) fileHash[dep.FromId], (File) fileHash[dep.ToId]));
			}

			foreach (FileAssociationBase attach in attachbuilder.Array)
			{
				if (fileHash.ContainsKey(attach.FromId) && fileHash.Contains(attach.ToId))
					list.Add(new FileAssociation(attach, (File) fileHash[attach.FromId], (File) fileHash[attach.ToId]));
			}

			return list;
		}

		/// <summary>
		/// Batch form of GetFileAssociationsById. It returns one inner ArrayList per input id, in
		/// input order. A null fileIds throws at fileIds.Length, and an empty array yields an empty
		/// outer list.
		/// </summary>
		public static System.Collections.ArrayList GetFileAssociationsByIds(long[] fileIds, AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			// buld the fileIds XML parameter for the SQL SP.
			long[] fileIdx = new long[fileIds.Length];

			System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
			System.Xml.XmlElement e = doc.CreateElement("FileIds");
			// Builds a FileIds element with one Id child per input, holding the id and its
			// position. For ids [42, 7] the children carry (42, 0) and (7, 1).
			for (int i = 0; i <= fileIds.Length -1; i++ )
			{
				// Group keys are the positions 0..n-1, not the ids. So duplicate input ids still
				// get separate groups.
				fileIdx[i] = i;
				System.Xml.XmlElement ie = doc.CreateElement("Id");
				ie.SetAttribute("Id", fileIds[i].ToString());
				ie.SetAttribute("Idx", i.ToString());
				e.AppendChild(ie);
			}

			string strFilesIds = e.OuterXml;

			Director director = new Director(GET_FILESASSOCIATIONS_SP, strFilesIds, (relation == AssociationRelationEnum.Parents || relation == AssociationRelationEnum.All), 
				(relation == AssociationRelationEnum.Children || relation == AssociationRelationEnum.All), recurse, includeHidden, Connectivity.Core.DataAccess.Sites.GetSiteName());

			// Each grouping builder splits its result set by those position keys.
			// GroupBuilder(fileIdx[j]) reads back the rows for input j.
			GroupingEntityBuilder fileBuilder = new GroupingEntityBuilder(new FileBuilder(), fileIdx);
			GroupingBuilder depBuilder = new GroupingBuilder(new FileAssociationBaseBuilder(), fileIdx);
			GroupingBuilder attachbuilder = new GroupingBuilder(new FileAssociationBaseBuilder(), fileIdx);

			director.AddResultSetBuilder(fileBuilder);
			director.AddResultSetBuilder(depBuilder);
			director.AddResultSetBuilder(attachbuilder);

			director.Execute();

			System.Collections.ArrayList allFileAssociations = new System.Collections.ArrayList();

			// The per-input work repeats the single-file lookup and filter on each group.
			for (int j = 0; j < fileIds.Length; j++) 
			{
				var fileBsld = fileBuilder.GroupBuilder(fileIdx[j]);
				var depBsld = depBuilder.GroupBuilder(fileIdx[j]);
				var attachbsld = attachbuilder.GroupBuilder(fileIdx[j]);

				System.Collections.ArrayList list = new System.Collections.ArrayList();
				// Create file hash for fast lookup.
				System.Collections.Hashtable fileHash = new System.Collections.Hashtable();
				foreach (File file in fileBsld.Array)
					fileHash.Add(file.FileIterationId, file);

				foreach (FileAssociationBase dep in depBsld.Array)
				{
					if (fileHash.ContainsKey(dep.FromId) && fileHash.Contains(dep.ToId))
						list.Add(new FileAssociation(dep, (File) fileHash[dep.FromId], (File) fileHash[dep.ToId]));
				}

				foreach (FileAssociationBase attach in attachbsld.Array)
				{
					if (fileHash.ContainsKey(attach.FromId) && fileHash.Contains(attach.ToId))
						list.Add(new FileAssociation(attach, (File) fileHash[attach.FromId], (File) fileHash[attach.ToId]));
				}

				// An input with no matching rows still adds an empty list, which keeps outer
				// positions aligned with fileIds.
				allFileAssociations.Add(list);
			}
			return allFileAssociations;
		}

		/// <summary>
		/// Same three-result-set flow as GetFileAssociationsById, but the query is keyed by a file
		/// master id and uses the latest-associations procedure.
		/// </summary>
		public static System.Collections.ArrayList GetLatestFileAssociationsByMasterId(long fileMasterId, AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{

			Director director = new Director(GET_LATEST_FILEASSOCIATIONS_SP, fileMasterId, (relation == AssociationRelationEnum.Parents || relation == AssociationRelationEnum.All), 
				(relation == AssociationRelationEnum.Children || relation == AssociationRelationEnum.All), recurse, includeHidden, Connectivity.Core.DataAccess.Sites.GetSiteName());
			Builder fileBuilder = new FileBuilder();
			Builder depBuilder = new FileAssociationBaseBuilder();
			Builder attachbuilder = new FileAssociationBaseBuilder();
			director.AddResultSetBuilder(fileBuilder);
			director.AddResultSetBuilder(depBuilder);
			director.AddResultSetBuilder(attachbuilder);
			director.Execute();

			System.Collections.ArrayList list = new System.Collections.ArrayList();
			// Create file hash for fast lookup.
			System.Collections.Hashtable fileHash = new System.Collections.Hashtable();
			foreach (File file in fileBuilder.Array)
				fileHash.Add(file.FileIterationId, file);

			foreach (FileAssociationBase dep in depBuilder.Array)
			{
				if (fileHash.ContainsKey(dep.FromId) && fileHash.Contains(dep.ToId))
					list.Add(new FileAssociation(dep, (File) fileHash[dep.FromId], (File) fileHash[dep.ToId]));
			}

			foreach (FileAssociationBase attach in attachbuilder.Array)
			{
				if (fileHash.ContainsKey(attach.FromId) && fileHash.Contains(attach.ToId))
					list.Add(new FileAssociation(attach, (File) fileHash[attach.FromId], (File) fileHash[attach.ToId]));
			}

			return list;
		}
	}
}
