/*
 * Answers dependency queries for a fixed list of product components handed in by the caller, such
 * as the check-out command. GetDependencyList asks the component service for associated file paths
 * in the requested direction. With no relation it takes each component's own file version instead.
 * Either way it turns the result into hierarchy items keyed by path and then fills in their sizes.
 * The other members report the component list, its count and the names of its entries.
 */
using System;
using System.Collections;
using Connectivity.Services.Document;
using Connectivity.Proxies.Component;
using Connectivity.Services.Component;
using FilePath = Connectivity.Services.Component.FilePath;
using ComponentServiceProxy = Connectivity.Proxies.Component.ComponentServiceProxy;
using Connectivity.Explorer.Document;
using System.Collections.Generic;

namespace Connectivity.Explorer.Component
{
    public class ComponentGetDependencies : IGetDependencies
    {
        #region Constructor

        public ComponentGetDependencies(ArrayList components)
        {
            // The list is kept by reference, not copied, and every member reads it.
            m_components = components;
        }

        #endregion

        #region IGetDependencies Members
        ArrayList IGetDependencies.GetSelectionList()
        {
            return m_components;
        }

        ArrayList IGetDependencies.GetDependencyList(FileVersion.DependencyRelationEnum relations, bool getlatest, bool recurseChildren, bool recurseParents, File.Attributes fileAttribs)
        {
            ArrayList itemList = new ArrayList();
            List<FilePath>[] paths = null;

            // This branch runs when only one of the two recursion flags is set, so each direction
            // is queried with its own flag. The last argument is true only when the requested
            // attributes are exactly Referenced.
            if (relations != FileVersion.DependencyRelationEnum.None &&
                recurseChildren != recurseParents)
            {
                if (relations == FileVersion.DependencyRelationEnum.Children)
                {
                    paths = Components.GetAssociatedFilePathsByComponents(m_components,
                        ComponentServiceProxy.ComponentAssociationRelationEnum.AssociatedComponent,
                        recurseChildren, (fileAttribs == File.Attributes.Referenced));
                }
                else if (relations == FileVersion.DependencyRelationEnum.Parents)
                {
                    paths = Components.GetAssociatedFilePathsByComponents(m_components,
                        ComponentServiceProxy.ComponentAssociationRelationEnum.AssumingComponent,
                        recurseParents, fileAttribs == File.Attributes.Referenced);
                }
                else if (relations == FileVersion.DependencyRelationEnum.ParentsAndChildren)
                {
                    // For both directions, children and parents are fetched in separate calls and
                    // merged per component index below. For example, a component with two child
                    // paths and one parent path ends up with a list of three.
                    paths = Components.GetAssociatedFilePathsByComponents(m_components,
                        ComponentServiceProxy.ComponentAssociationRelationEnum.AssociatedComponent,
                        recurseChildren, fileAttribs == File.Attributes.Referenced);
                    List<FilePath>[] parents = Components.GetAssociatedFilePathsByComponents(m_components,
                        ComponentServiceProxy.ComponentAssociationRelationEnum.AssumingComponent,
                        recurseParents, fileAttribs == File.Attributes.Referenced);
                    // Relies on both results having one list per component, in the same order;
                    // a null list for a component is treated as having no usages.
                    for (int i = 0; i < paths.Length; i++)
                    {
                        List<FilePath> tmpList = paths[i];
                        if (tmpList == null)
                            paths[i] = parents[i];
                        else if (parents[i] != null)
                            tmpList.AddRange(parents[i]);
                    }
                }
            }
            else if (relations != FileVersion.DependencyRelationEnum.None)
            {
                // Here both recursion flags are equal, so one call serves either direction and
                // recurseChildren stands for both. Both stays as the type for any relation other
                // than Children or Parents.
                ComponentServiceProxy.ComponentAssociationRelationEnum type =
                    ComponentServiceProxy.ComponentAssociationRelationEnum.Both;
                if (relations == FileVersion.DependencyRelationEnum.Children)
                {
                    type = ComponentServiceProxy.ComponentAssociationRelationEnum.AssociatedComponent;
                }
                else if (relations == FileVersion.DependencyRelationEnum.Parents)
                {
                    type = ComponentServiceProxy.ComponentAssociationRelationEnum.AssumingComponent;
                }

                paths = Components.GetAssociatedFilePathsByComponents(m_components, type, recurseChildren,
                    (fileAttribs == File.Attributes.Referenced));
            }


            if (relations == FileVersion.DependencyRelationEnum.None)
            {
                // With no relation, only the components' own files are returned. Each component's
                // FileVersionId is fetched, and each file gets one item per parent folder, named
                // folder full name plus '/' plus version name. So a file in two folders yields two
                // items.
                long[] ids = new long[m_components.Count];
                int i = 0;
                foreach (ProductComponent pc in m_components)
                    ids[i++] = pc.FileVersionId;

                ArrayList fvs = Connectivity.Explorer.Document.FileVersions.GetFileVersionsByIDs(ids);
                foreach (FileVersion fileVersion in fvs)
                {
                    foreach (Folder fileParentFolder in fileVersion.File.ParentFolders)
                        itemList.Add(new EnhancedHierarchyItem(
                            fileParentFolder.FullName + '/' + fileVersion.Name,
                            fileVersion));
                }
            }
            else
            {
                // fps keeps one path per FileId and pathIdMap keeps one FileId per path. A path
                // reported by several components, or in both directions, therefore produces a
                // single item, while two distinct paths to the same file still produce two items.
                Dictionary<long, FilePath> fps = new Dictionary<long, FilePath>();
                Dictionary<string, long> pathIdMap = new Dictionary<string, long>();

                for (int i = 0; i < m_components.Count; ++i)
                {
                    List<FilePath> paths1 = paths[i];
                    if (paths1 == null)
                    {
                        // This can be legally null when there are no usages of
                        // the component the caller is asking about
                        continue;
                    }
                    foreach (FilePath path in paths1)
                    {
                        fps[path.FileId] = path;
                        pathIdMap[path.Path] = path.FileId;
                    }
                }

                // reconstruct ids
                long[] ids = new long[fps.Count];
                // Only distinct file ids are sent to the service, in the order of the dictionary
                // keys.
                fps.Keys.CopyTo(ids, 0);

                // find the fvs with the reconstructed ids
                ArrayList fvs = Connectivity.Explorer.Document.FileVersions.GetFileVersionsByIDs(ids);

                Dictionary<long, FileVersion> fvMap = new Dictionary<long, FileVersion>();

                // turn the fv list into a dictionary so we can
                // look up their fileid
                foreach (FileVersion fv in fvs)
                {
                    // Add throws if the service returns two versions with the same Id.
                    fvMap.Add(fv.Id, fv);
                }

                // iterate through the path map, which is indexed by
                // paths and contains fileids, and build the item list
                foreach (string path in pathIdMap.Keys)
                {
                    long fileId = pathIdMap[path];
                    // The file id stored for the path is used as the key into the versions indexed
                    // by their Id. The indexer throws if no version came back under that key.
                    FileVersion fv = fvMap[fileId];
                    itemList.Add(new EnhancedHierarchyItem(path, fv));
                }
            }

            // The list is passed by ref, so the helper fills in item sizes and may hand back a
            // different list object; the caller gets whatever list it leaves.
            EnhancedHierarchyItem.GetEnhancedHierarchyItemSizes(ref itemList);

            return itemList;
        }

        int IGetDependencies.NumSelections
        {
            get
            {
                // Zero when no list was given.
                int num = 0;
                if (m_components != null)
                {
                    num = m_components.Count;
                }
                return num;
            }
        }

        string IGetDependencies.GetSelectionName(int index)
        {
            // Returns an empty string for a missing list, an index outside the list, or an entry
            // that is not a ProductComponent.
            if (m_components == null) return string.Empty;
            if (index >= 0 && index < m_components.Count)
            {
                ProductComponent component = m_components[index] as ProductComponent;
                if (component != null)
                {
                    return component.Name;
                }
            }
            return string.Empty;
        }

        bool IGetDependencies.AllSelectionsInList(ArrayList ehiList)
        {
            // Reports every item list as covering the selection, without looking at it.
            return true;
        }

        #endregion

        #region Private members
        private ArrayList m_components;
        #endregion
    }
}
