// Stands in for the component server's web service: components, their structure and properties are
// read from the BOMs and property definitions the document service holds (DocumentService.asmx of
// the same site, called with the caller's ticket).
using System;
using System.Collections.Generic;
using System.Web.Services;
using System.Web.Services.Protocols;
using Connectivity.Core.Security;
using Doc = Connectivity.Proxies.Document.DocumentServiceProxy;

namespace ComponentService
{
	/// <summary>
	/// A component is one component of a file's BOM; its id is fileId * IdBase + the BOM's own
	/// component id. A component that refers to another file (XRefTyp External) stands for the root
	/// component of that file's BOM.
	/// </summary>
	[WebService(Namespace = Ns)]
	public class ComponentService : WebService
	{
		public const string Ns = "http://AutodeskDM/Services/Component/01/02/2007/";
		const long IdBase = 10000;

		static long s_extractionTemplateFolderId = -1;

		public SecurityHeader securityHeader;

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public CompBOM GetComponentBOMByFileIds(long[] fileIds, CompBOMViewOptions options)
		{
			Bom bom = new Bom(Documents());
			foreach (long fileId in fileIds)
			{
				long root = bom.RootOf(fileId);
				if (root >= 0)
				{
					bom.Roots.Add(root);
					bom.Expand(root, (options & CompBOMViewOptions.kInclAllChildren) != 0);
				}
			}
			return bom.ToCompBOM();
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public CompBOM GetComponentBOMByComponentIds(long[] componentIds, CompBOMViewOptions options)
		{
			Bom bom = new Bom(Documents());
			foreach (long id in componentIds)
			{
				if (bom.Get(id) == null)
					continue;
				if ((options & CompBOMViewOptions.kForWhereUsed) != 0)
				{
					// Where used: the chain of parents within the file up to its root.
					long root = bom.RootOf(id / IdBase);
					bom.Roots.Add(root);
					bom.ExpandTowards(root, id);
				}
				else if ((options & CompBOMViewOptions.cvoLUnderOccurrences) != 0)
				{
					// Under occurrences: the components that use it, each as a child of the one it
					// uses, up to their roots (the client reads these children as the parents).
					bom.Roots.Add(id);
					bom.ExpandUsers(id, new HashSet<long>());
				}
				else
				{
					bom.Roots.Add(id);
					bom.Expand(id, (options & CompBOMViewOptions.kInclAllChildren) != 0);
				}
			}
			return bom.ToCompBOM();
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public PropInst[] GetComponentProperties(long[] componentIds, long[] propertyDefIds)
		{
			Bom bom = new Bom(Documents());
			Doc.PropDef[] defs = bom.Service.GetAllPropertyDefinitions();
			List<PropInst> result = new List<PropInst>();
			foreach (long id in componentIds)
			{
				List<PropInst> values = bom.SystemProperties(id);
				values.AddRange(bom.Properties(id, defs));
				foreach (PropInst each in values)
				{
					if (propertyDefIds.Length == 0 || Array.IndexOf(propertyDefIds, each.PropDefId) >= 0)
						result.Add(each);
				}
			}
			return result.ToArray();
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public PropDef[] GetAllComponentPropertyDefinitions()
		{
			return WithSystem(Convert(Documents().GetAllPropertyDefinitions()));
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public PropDef[] GetAllComponentPropertyDefinitionsExtended()
		{
			return WithSystem(Convert(Documents().GetAllPropertyDefinitionsExtended()));
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public void SetPropertyDefinitionDisplayName(long propertyDefinitionId, string displayName)
		{
			PropDef system = Array.Find(s_system, d => d.Id == propertyDefinitionId);
			if (system != null)
				system.DispName = displayName;
			else
				Documents().SetPropertyDefinitionDisplayName(propertyDefinitionId, displayName);
		}

		/// <summary>
		/// The component's own properties (set ba2bb64e-..., the keys the client's product views
		/// name): not in the document service, so this stand-in keeps them, under negative ids (the
		/// client's default properties).
		/// </summary>
		static readonly PropDef[] s_system =
		{
			SystemDef(-1, "0", "Create Date", "CreateDate", "datetime"),
			SystemDef(-2, "1", "Created By", "CreateUserName", "nvarchar"),
			SystemDef(-3, "2", "Name", "Name", "nvarchar"),
			SystemDef(-4, "3", "Type", "Type", "nvarchar"),
			SystemDef(-5, "4", "Multiple Definitions", "MultipleDefinitions", "bit"),
		};

		const string SystemSetId = "ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d";

		static PropDef SystemDef(long id, string propId, string name, string sysName, string type)
		{
			PropDef def = new PropDef();
			def.Id = id;
			def.PropId = propId;
			def.SetId = SystemSetId;
			def.DispName = name;
			def.SysName = sysName;
			def.Typ = type;
			def.IsAct = true;
			return def;
		}

		static PropDef[] WithSystem(PropDef[] defs)
		{
			List<PropDef> all = new List<PropDef>(s_system);
			if (defs != null)
				all.AddRange(defs);
			return all.ToArray();
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public Folder GetExtractionTemplateFolder()
		{
			if (s_extractionTemplateFolderId < 0)
				return null;
			Doc.Folder folder = Documents().GetFolderById(s_extractionTemplateFolderId);
			Folder result = new Folder();
			result.Id = folder.Id;
			result.ParId = folder.ParId;
			result.Name = folder.Name;
			result.FullName = folder.FullName;
			result.CreateDate = folder.CreateDate;
			result.CreateUserId = folder.CreateUserId;
			result.IsAct = folder.IsAct;
			result.IsLib = folder.IsLib;
			result.CreateUserName = folder.CreateUserName;
			result.NumClds = folder.NumClds;
			result.FullUncName = folder.FullUncName;
			result.Cloaked = folder.Cloaked;
			return result;
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public void SetExtractionTemplateFolder(long folderId)
		{
			// The folder must exist (the document service refuses an unknown id).
			Documents().GetFolderById(folderId);
			s_extractionTemplateFolderId = folderId;
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public Comp[] FindComponentsBySearchConditions(SrchCond[] conditions, bool latestOnly)
		{
			Bom bom = new Bom(Documents());
			List<Comp> hits = new List<Comp>();
			foreach (long fileId in bom.LatestFileIds())
				foreach (long id in bom.Search(fileId, conditions))
					hits.Add(bom.Get(id));
			return hits.ToArray();
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public CompBOM FindComponentsAndBOMBySearchConditionsAndFileIds(SrchCond[] conditions, bool latestOnly, long[] fileIds,
			CompBOMViewOptions options, out long[] componentSearchHits)
		{
			Bom bom = new Bom(Documents());
			List<long> hits = new List<long>();
			foreach (long fileId in fileIds)
			{
				hits.AddRange(bom.Search(fileId, conditions));
				long root = bom.RootOf(fileId);
				if (root >= 0)
				{
					bom.Roots.Add(root);
					bom.Expand(root, (options & CompBOMViewOptions.kInclAllChildren) != 0);
				}
			}
			componentSearchHits = hits.ToArray();
			return bom.ToCompBOM();
		}

		[WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
		public CompFilePathArray[] GetAssociatedFilePathsByComponentIds(long[] componentIds, ComponentAssociationRelationEnum relation,
			bool recurse, bool includeHidden)
		{
			Bom bom = new Bom(Documents());
			CompFilePathArray[] result = new CompFilePathArray[componentIds.Length];
			for (int i = 0; i < componentIds.Length; i++)
			{
				List<long> fileIds = new List<long>();
				Comp comp = bom.Get(componentIds[i]);
				if (comp != null)
				{
					// The file that holds the component (its assuming file), the file it stands
					// for (associated) or both; with recurse, the files below it too.
					if (relation != ComponentAssociationRelationEnum.AssociatedComponent)
						fileIds.Add(componentIds[i] / IdBase);
					if (relation != ComponentAssociationRelationEnum.AssumingComponent && !fileIds.Contains(comp.FileId))
						fileIds.Add(comp.FileId);
					if (recurse)
					{
						bom.Expand(componentIds[i], true);
						foreach (Comp below in bom.Below(componentIds[i]))
							if (!fileIds.Contains(below.FileId))
								fileIds.Add(below.FileId);
					}
				}
				List<CompFilePath> paths = new List<CompFilePath>();
				foreach (long fileId in fileIds)
				{
					Doc.File file = bom.Service.GetFileById(fileId);
					if (file.Hidden && !includeHidden)
						continue;
					Doc.Folder[] folders = bom.Service.GetFoldersByFileMasterId(file.MasterId);
					CompFilePath path = new CompFilePath();
					path.FileId = fileId;
					path.Path = (folders != null && folders.Length > 0 ? folders[0].FullName + "/" : "") + file.Name;
					paths.Add(path);
				}
				result[i] = new CompFilePathArray();
				result[i].CompFilePaths = paths.ToArray();
			}
			return result;
		}

		/// <summary>
		/// The document service of this site, called under the caller's ticket.
		/// </summary>
		Doc.DocumentServiceWse Documents()
		{
			Doc.DocumentServiceWse service = new Doc.DocumentServiceWse();
			Uri here = Context.Request.Url;
			service.Url = new Uri(here, "DocumentService.asmx").AbsoluteUri;
			service.SecurityHeaderValue = new Doc.SecurityHeader();
			if (securityHeader != null)
			{
				service.SecurityHeaderValue.UserId = securityHeader.UserId;
				service.SecurityHeaderValue.Ticket = securityHeader.Ticket;
			}
			return service;
		}

		static PropDef[] Convert(Doc.PropDef[] defs)
		{
			if (defs == null)
				return null;
			PropDef[] result = new PropDef[defs.Length];
			for (int i = 0; i < defs.Length; i++)
			{
				result[i] = new PropDef();
				result[i].Id = defs[i].Id;
				result[i].PropId = defs[i].PropId;
				result[i].SetId = defs[i].SetId;
				result[i].DispName = defs[i].DispName;
				result[i].SysName = defs[i].SysName;
				result[i].Typ = defs[i].Typ;
				result[i].IsAct = defs[i].IsAct;
				result[i].DfltVal = defs[i].DfltVal;
				result[i].UsageCount = defs[i].UsageCount;
				result[i].ValArray = defs[i].ValArray;
			}
			return result;
		}

		/// <summary>
		/// The components read so far from the files' BOMs, and those picked for the answer.
		/// </summary>
		class Bom
		{
			public readonly Doc.DocumentServiceWse Service;
			public readonly List<long> Roots = new List<long>();
			readonly Dictionary<long, Doc.BOM> m_boms = new Dictionary<long, Doc.BOM>();
			readonly Dictionary<long, Comp> m_picked = new Dictionary<long, Comp>();
			readonly List<CompInst> m_instances = new List<CompInst>();

			public Bom(Doc.DocumentServiceWse service)
			{
				Service = service;
			}

			Doc.BOM BomOf(long fileId)
			{
				Doc.BOM bom;
				if (!m_boms.TryGetValue(fileId, out bom))
				{
					bom = Service.GetBOMByFileId(fileId);
					m_boms[fileId] = bom;
				}
				return bom;
			}

			Doc.BOMComp BomComp(long id)
			{
				Doc.BOM bom = BomOf(id / IdBase);
				if (bom == null || bom.CompArray == null)
					return null;
				foreach (Doc.BOMComp each in bom.CompArray)
					if (each.Id == id % IdBase)
						return each;
				return null;
			}

			/// <summary>
			/// The root component of the file's BOM (its first scheme's, else the first component
			/// that is no child); -1 when the file has no BOM.
			/// </summary>
			public long RootOf(long fileId)
			{
				Doc.BOM bom = BomOf(fileId);
				if (bom == null || bom.CompArray == null || bom.CompArray.Length == 0)
					return -1;
				if (bom.SchmArray != null && bom.SchmArray.Length > 0 && bom.SchmArray[0].RootCompId >= 0)
					return fileId * IdBase + bom.SchmArray[0].RootCompId;
				foreach (Doc.BOMComp each in bom.CompArray)
				{
					bool isChild = false;
					if (bom.InstArray != null)
						foreach (Doc.BOMInst inst in bom.InstArray)
							isChild |= inst.CldId == each.Id;
					if (!isChild)
						return fileId * IdBase + each.Id;
				}
				return fileId * IdBase + bom.CompArray[0].Id;
			}

			/// <summary>
			/// The component id stands for: an external reference stands for its file's root.
			/// </summary>
			long Resolve(long id)
			{
				Doc.BOMComp comp = BomComp(id);
				if (comp != null && comp.XRefTyp == Doc.XRefTypeEnum.External && comp.XRefId > 0)
				{
					long root = RootOf(comp.XRefId);
					if (root >= 0)
						return root;
				}
				return id;
			}

			public Comp Get(long id)
			{
				Comp comp;
				if (m_picked.TryGetValue(id, out comp))
					return comp;
				Doc.BOMComp state = BomComp(id);
				if (state == null)
					return null;
				comp = new Comp();
				comp.Id = id;
				comp.FileId = state.XRefTyp == Doc.XRefTypeEnum.External && state.XRefId > 0 ? state.XRefId : id / IdBase;
				comp.Name = state.Name;
				if (state.XRefTyp == Doc.XRefTypeEnum.External && state.XRefId > 0 && String.IsNullOrEmpty(comp.Name))
				{
					// The server keeps only the reference: the component is named after its file.
					Doc.File file = Service.GetFileById(state.XRefId);
					comp.Name = System.IO.Path.GetFileNameWithoutExtension(file.Name);
				}
				comp.UID = state.UniqueId;
				comp.BaseUofM = state.BaseUOM;
				comp.BOMStruct = state.BOMStruct.ToString();
				switch (state.CompTyp)
				{
					case Doc.ComponentTypeEnum.Part: comp.Typ = ComponentTyp.Part; break;
					case Doc.ComponentTypeEnum.Assembly: comp.Typ = ComponentTyp.Assembly; break;
					case Doc.ComponentTypeEnum.Standard: comp.Typ = ComponentTyp.Standard; break;
					case Doc.ComponentTypeEnum.Virtual: comp.Typ = ComponentTyp.Virtual; break;
					default: comp.Typ = ComponentTyp.Unknown; break;
				}
				m_picked[id] = comp;
				return comp;
			}

			List<KeyValuePair<long, Doc.BOMInst>> Children(long id)
			{
				List<KeyValuePair<long, Doc.BOMInst>> children = new List<KeyValuePair<long, Doc.BOMInst>>();
				long fileId = id / IdBase;
				Doc.BOM bom = BomOf(fileId);
				if (bom != null && bom.InstArray != null)
					foreach (Doc.BOMInst inst in bom.InstArray)
						if (inst.ParId == id % IdBase)
							children.Add(new KeyValuePair<long, Doc.BOMInst>(Resolve(fileId * IdBase + inst.CldId), inst));
				return children;
			}

			/// <summary>
			/// Picks the component and its children (all levels when allLevels, else one).
			/// </summary>
			public void Expand(long id, bool allLevels)
			{
				Expand(id, allLevels, new HashSet<long>());
			}

			void Expand(long id, bool allLevels, HashSet<long> done)
			{
				if (Get(id) == null || !done.Add(id))
					return;
				foreach (KeyValuePair<long, Doc.BOMInst> child in Children(id))
				{
					if (Get(child.Key) == null)
						continue;
					AddInstance(id, child.Key, child.Value);
					if (allLevels)
						Expand(child.Key, true, done);
				}
				// Each definition's children come as a group under the component, keyed by the
				// definition (ParEquivCompId); a definition without children as a group of none.
				foreach (long definition in Definitions(id))
				{
					CompInst group = null;
					foreach (KeyValuePair<long, Doc.BOMInst> child in Children(definition))
					{
						if (Get(child.Key) == null)
							continue;
						group = AddInstance(definition, child.Key, child.Value);
						group.ParCompId = id;
						if (allLevels)
							Expand(child.Key, true, done);
					}
					if (group == null)
					{
						group = new CompInst();
						group.CompInstId = -1;
						group.ParCompId = id;
						group.ParEquivCompId = definition;
						group.CldCompId = -1;
						m_instances.Add(group);
					}
				}
			}

			/// <summary>
			/// A virtual component has no file of its own: the files whose BOM root carries its
			/// unique id (part number) define it, each one of its definitions.
			/// </summary>
			List<long> Definitions(long id)
			{
				List<long> definitions = new List<long>();
				Doc.BOMComp comp = BomComp(id);
				if (comp == null || comp.CompTyp != Doc.ComponentTypeEnum.Virtual || String.IsNullOrEmpty(comp.UniqueId))
					return definitions;
				foreach (long fileId in LatestFileIds())
				{
					long root = fileId == id / IdBase ? -1 : RootOf(fileId);
					Doc.BOMComp rootComp = root >= 0 ? BomComp(root) : null;
					if (rootComp != null && rootComp.CompTyp != Doc.ComponentTypeEnum.Virtual && rootComp.UniqueId == comp.UniqueId && Get(root) != null)
						definitions.Add(root);
				}
				return definitions;
			}

			/// <summary>
			/// Picks the path from the root down to the component; true when it is below the root.
			/// </summary>
			public bool ExpandTowards(long id, long target)
			{
				if (Get(id) == null)
					return false;
				if (id == target)
					return true;
				bool found = false;
				foreach (KeyValuePair<long, Doc.BOMInst> child in Children(id))
				{
					if (child.Key / IdBase == id / IdBase && ExpandTowards(child.Key, target))
					{
						AddInstance(id, child.Key, child.Value);
						found = true;
					}
				}
				return found;
			}

			/// <summary>
			/// Picks the components whose instances use the component, in its own file and in the
			/// files that depend on its file, then theirs, each as a child of the one it uses.
			/// </summary>
			public void ExpandUsers(long id, HashSet<long> done)
			{
				if (Get(id) == null || !done.Add(id))
					return;
				List<long> fileIds = new List<long>();
				fileIds.Add(id / IdBase);
				Doc.FileAssoc[] users = Service.GetFileAssociationsById(id / IdBase, Doc.AssociationRelationEnum.Parents, false, false);
				if (users != null)
					foreach (Doc.FileAssoc each in users)
						if (!fileIds.Contains(each.ParFile.Id))
							fileIds.Add(each.ParFile.Id);
				foreach (long fileId in fileIds)
				{
					Doc.BOM bom = BomOf(fileId);
					if (bom != null && bom.InstArray != null)
						foreach (Doc.BOMInst inst in bom.InstArray)
							if (Resolve(fileId * IdBase + inst.CldId) == id && Get(fileId * IdBase + inst.ParId) != null)
							{
								AddInstance(id, fileId * IdBase + inst.ParId, inst).CompInstId = fileId * IdBase + inst.Id;
								ExpandUsers(fileId * IdBase + inst.ParId, done);
							}
				}
			}

			CompInst AddInstance(long parent, long child, Doc.BOMInst inst)
			{
				CompInst instance = new CompInst();
				instance.CompInstId = parent / IdBase * IdBase + inst.Id;
				instance.ParCompId = parent;
				instance.ParEquivCompId = parent;
				instance.CldCompId = child;
				instance.Usage = inst.Quant;
				m_instances.Add(instance);
				return instance;
			}

			public IEnumerable<Comp> Below(long id)
			{
				foreach (CompInst inst in m_instances)
					if (inst.ParCompId == id && inst.CldCompId != -1)
					{
						yield return Get(inst.CldCompId);
						foreach (Comp deeper in Below(inst.CldCompId))
							yield return deeper;
					}
			}

			/// <summary>
			/// The component's own properties: its name and type, the creation of the file version
			/// that holds it, and whether it has more than one definition.
			/// </summary>
			public List<PropInst> SystemProperties(long id)
			{
				List<PropInst> result = new List<PropInst>();
				Comp comp = Get(id);
				if (comp == null)
					return result;
				Doc.File file = Service.GetFileById(comp.FileId);
				object[] values = { file.CreateDate, file.CreateUserName, comp.Name, comp.Typ.ToString(), Definitions(id).Count > 1 };
				for (int i = 0; i < s_system.Length; i++)
				{
					PropInst inst = new PropInst();
					inst.EntityId = id;
					inst.PropDefId = s_system[i].Id;
					inst.Val = values[i];
					inst.ValTyp = s_system[i].Typ;
					result.Add(inst);
				}
				return result;
			}

			/// <summary>
			/// The component's values from its BOM, under the vault's property definitions of the
			/// same property set and id.
			/// </summary>
			public List<PropInst> Properties(long id, Doc.PropDef[] defs)
			{
				List<PropInst> result = new List<PropInst>();
				Doc.BOM bom = BomOf(id / IdBase);
				if (bom == null || bom.CompAttrArray == null || bom.PropArray == null)
					return result;
				foreach (Doc.BOMCompAttr attr in bom.CompAttrArray)
				{
					if (attr.CompId != id % IdBase)
						continue;
					foreach (Doc.BOMProp prop in bom.PropArray)
					{
						if (prop.Id != attr.PropId)
							continue;
						Doc.PropDef def = defs == null ? null : Array.Find(defs, d => SetId(d.SetId) == SetId(prop.PropSetId) && d.PropId == prop.PropId);
						if (def == null)
							continue;
						PropInst inst = new PropInst();
						inst.EntityId = id;
						inst.PropDefId = def.Id;
						inst.Val = attr.Val;
						inst.ValTyp = def.Typ;
						result.Add(inst);
					}
				}
				return result;
			}

			/// <summary>
			/// The file's components whose name or values hold each condition's text.
			/// </summary>
			public List<long> Search(long fileId, SrchCond[] conditions)
			{
				List<long> hits = new List<long>();
				Doc.BOM bom = BomOf(fileId);
				if (bom == null || bom.CompArray == null)
					return hits;
				Doc.PropDef[] defs = null;
				foreach (Doc.BOMComp each in bom.CompArray)
				{
					long id = fileId * IdBase + each.Id;
					bool all = true;
					foreach (SrchCond condition in conditions)
					{
						string text = condition.SrchTxt ?? "";
						bool match = false;
						if (condition.PropTyp != PropertySearchType.SingleProperty && Contains(Get(id).Name, text))
							match = true;
						if (!match)
						{
							if (defs == null)
								defs = Service.GetAllPropertyDefinitions();
							foreach (PropInst value in Properties(id, defs))
								if ((condition.PropTyp != PropertySearchType.SingleProperty || value.PropDefId == condition.PropDefId)
									&& Contains(value.Val as string, text))
									match = true;
						}
						all &= match;
					}
					if (all)
						hits.Add(id);
				}
				return hits;
			}

			// A property set id as the vault keeps it: "{32853F0F-...}" and "32853f0f-..." are one set.
			static string SetId(string id)
			{
				return id == null ? null : id.Trim('{', '}').ToLowerInvariant();
			}

			static bool Contains(string value, string text)
			{
				return value != null && value.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0;
			}

			/// <summary>
			/// The latest version of every file in the vault.
			/// </summary>
			public List<long> LatestFileIds()
			{
				List<long> ids = new List<long>();
				Doc.Folder root = Service.GetFolderRoot();
				List<long> folderIds = new List<long>();
				folderIds.Add(root.Id);
				Doc.Folder[] below = Service.GetFoldersByParentId(root.Id, true);
				if (below != null)
					foreach (Doc.Folder each in below)
						folderIds.Add(each.Id);
				foreach (long folderId in folderIds)
				{
					Doc.File[] files = Service.GetLatestFilesByFolderId(folderId, true);
					if (files != null)
						foreach (Doc.File file in files)
							if (!ids.Contains(file.Id))
								ids.Add(file.Id);
				}
				return ids;
			}

			public CompBOM ToCompBOM()
			{
				CompBOM result = new CompBOM();
				result.CompArray = new List<Comp>(m_picked.Values).ToArray();
				result.InstArray = m_instances.ToArray();
				result.RootCompIdArray = Roots.ToArray();
				return result;
			}
		}
	}
}
