using System;
using System.Collections;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Framework;

using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{

	#region Product Component Utility Collection

	/// <summary>
	/// Collection of Utilities for ProductComponents
	/// </summary>
	public class ProductComponentUtils
	{
		#region Component TreeList Driver Utilities

		/// <summary>
		/// Add the Component and its Children to the TreeListDriver
		/// </summary>
		/// <param name="treeListDriver">TreeListDriver to add items to</param>
		/// <param name="productComponent">ProductComponent to add</param>
		public static void AddWithChildrenToTreeListDriver(TreeListDriver treeListDriver, ProductComponent productComponent)
		{
			AddWithChildrenToTreeListDriverHelper(treeListDriver, productComponent, string.Empty, null);
		}
    
		/// <summary>
		/// Helper routine to to add the Component and its Children to the
		/// TreeListDriver
		/// </summary>
		/// <param name="treeListDriver">TreeListDriver to add item to</param>
		/// <param name="productComponent">ProductComponent to add</param>
		/// <param name="parentKey">Key of the Parent</param>
		/// <param name="alreadyAddedDependencies">Hashtable of already added ProductDependencies</param>
		private static void AddWithChildrenToTreeListDriverHelper(TreeListDriver treeListDriver, ProductComponent productComponent, string parentKey, Hashtable alreadyAddedDependencies)
		{
			// Each branch of the recursion gets its own copy of the visited set, so a dependency
			// already shown under one branch can still appear under a sibling branch, while a
			// cycle along a single path stops.
			Hashtable addedDependencies;
			if (alreadyAddedDependencies == null)
			{
				addedDependencies = new Hashtable();
			}
			else
			{
				// Cloning keeps the caller's set unchanged when this call adds children, so
				// siblings do not hide each other's subtrees.
				addedDependencies = alreadyAddedDependencies.Clone() as Hashtable;
			}
			string key = treeListDriver.AddObject(productComponent, parentKey, ((IExplorerObject)productComponent).GetImageIndex(ImageType.SmallIcon));

			// A StandardRef lists its children through its definition, so the dependency key here
			// uses the definition's Id rather than this component's Id.
			if (productComponent.Type == ProductComponent.ComponentType.StandardRef)
			{
				ProductComponent definition = productComponent.ComponentDefinition;
				if (definition != null)
				{
					foreach (ProductComponent child in definition.Children)
					{
						// The pair (parent Id, child Id) marks one edge; if the same edge comes up
						// again further down the path, it is skipped, and that is what ends the
						// recursion on cyclic structures.
						ProductDependency dependency = new ProductDependency(definition.Id, child.Id);
						if (! addedDependencies.Contains(dependency))
						{
							addedDependencies.Add(dependency, 0);
							AddWithChildrenToTreeListDriverHelper(treeListDriver, child, key, addedDependencies);
						}
					}
				}
			}
			else
			{
				foreach (ProductComponent child in productComponent.Children)
				{
					ProductDependency dependency = new ProductDependency(productComponent.Id, child.Id);
					if (! addedDependencies.Contains(dependency))
					{
						addedDependencies.Add(dependency, 0);
						AddWithChildrenToTreeListDriverHelper(treeListDriver, child, key, addedDependencies);
					}
				}
			}
		}
    
		/// <summary>
		/// Add the Component and its Parents to the TreeListDriver
		/// </summary>
		/// <param name="treeListDriver">TreeListDriver to add items to</param>
		/// <param name="productComponent">ProductComponent to add</param>
		public static void AddWithParentsToTreeListDriver(TreeListDriver treeListDriver, ProductComponent productComponent)
		{
			// The starting component is the root row with an empty parent key; its parents hang
			// beneath it, so the tree grows upward.
			string key = treeListDriver.AddObject(productComponent, string.Empty, ((IExplorerObject)productComponent).GetImageIndex(ImageType.SmallIcon));
			AddWithParentsToTreeListDriverHelper(treeListDriver, productComponent, key, new Hashtable());
		}
    
		/// <summary>
		/// Helper routine to to add the Component and its Parents to the
		/// TreeListDriver
		/// </summary>
		/// <param name="treeListDriver">TreeListDriver to add item to</param>
		/// <param name="productComponent">ProductComponent to add</param>
		/// <param name="parentKey">Key of the Parent</param>
		/// <param name="alreadyAddedDependencies">Hashtable of already added ProductDependencies</param>
		private static void AddWithParentsToTreeListDriverHelper(TreeListDriver treeListDriver, ProductComponent productComponent, string parentKey, Hashtable alreadyAddedDependencies)
		{
			Hashtable addedDependencies;
			if (alreadyAddedDependencies == null)
			{
				addedDependencies = new Hashtable();
			}
			else
			{
				// The clone is what the loop below adds to, and the recursive calls receive it, so
				// edges added at this level are seen by every deeper call.
				addedDependencies = alreadyAddedDependencies.Clone() as Hashtable;
			}

			// First, add all the Parents (and save up list of keys for second pass) to
			// make it more likely that each Parent's parents are already in the TreeList
			Hashtable keyLookup = new Hashtable();
			foreach (ProductComponent parent in productComponent.Parents)
			{
				// The pair here is (child Id, parent Id), the reverse of the key order used when
				// walking children.
				ProductDependency dependency = new ProductDependency(productComponent.Id, parent.Id);
				if (! addedDependencies.Contains(dependency))
				{
					addedDependencies.Add(dependency, 0);
					string key = treeListDriver.AddObject(parent, parentKey, ((IExplorerObject)parent).GetImageIndex(ImageType.SmallIcon));
					// The key is the ProductComponent object, so two distinct parent objects with
					// the same Id each get their own row.
					keyLookup.Add(parent, key);
				}
			}

			// Now do the recursive add
			foreach (ProductComponent parent in keyLookup.Keys)
			{
				string key = keyLookup[parent].ToString();
				AddWithParentsToTreeListDriverHelper(treeListDriver, parent, key, addedDependencies);
			}
		}
		#endregion

		#region GetComponetParentsUtil
		/// <summary>
		/// Handles the expanding of a ProductComponent's children to obtain
		/// a hierarchical list of parents for that component.
		/// The logic can be customized by registering delegates if needed.
		/// </summary>
		public class GetComponentParentsUtil
		{
			#region Delegates
			/// <summary>
			/// Delegate called before processing the parent and its children.
			/// </summary>
			/// <param name="prodComp">Current product component node</param>
			/// <param name="hashIdToProductComponent">Specified hash table to add unique parents and children to.</param>
			public delegate void GetComponentParentsPreProcessDelegate(ProductComponent prodComp, Hashtable hashIdToProductComponent);

			/// <summary>
			/// Delegate called after processing the parent. Called after processing each child.
			/// </summary>
			/// <param name="prodComp">Current product component node</param>
			/// <param name="parentList">Current product component's children</param>
			/// <param name="hashIdToProductComponent">Specified hash table to add unique parents and children to.</param>
			public delegate void GetComponentParentsPostProcessDelegate(ProductComponent prodComp, ArrayList parentList, Hashtable hashIdToProductComponent);
			#endregion

			#region ProtectedFields
			public GetComponentParentsPreProcessDelegate GetComponentParentsPreProcessHandler = null;
			public GetComponentParentsPostProcessDelegate GetComponentParentsPostProcessHandler = null;
			#endregion

			/// <summary>
			/// Get the children of the ProductComponent, add their respective parents and add
			/// this parent list to the other children's hash table
			/// </summary>
			/// <param name="productComponent">ProductComponent to start from</param>
			/// <param name="hashIdToProductComponent">Specified hash table to add unique parents and
			/// children to. Where the key is the product component parent and the value
			/// is the product component child.</param>
			public void GetComponentParents( ProductComponent productComponent, Hashtable hashIdToProductComponent )
			{
				// The bill of materials is fetched once for this component, with definitions and
				// occurrences included; the breadth-first walk below then runs over the returned
				// list in memory.
				long [] ids = new long [1];
				ids[0] = productComponent.Id;
				ArrayList prodCompList = Components.GetComponentBOMByComponenentIds(ids, Connectivity.Proxies.Component.ComponentServiceProxy.CompBOMViewOptions.cvoLDefinition | Connectivity.Proxies.Component.ComponentServiceProxy.CompBOMViewOptions.cvoLUnderOccurrences);
				Queue processingQueue = new Queue(prodCompList);

				Hashtable processedTable = new Hashtable();
								while (processingQueue.Count > 0)
				{
					ProductComponent prodComp = processingQueue.Dequeue() as ProductComponent;

					// Each object is expanded at most once, even if it is reachable through
					// several parents, and that keeps the queue finite on shared or cyclic
					// structures.
					if (processedTable.Contains(prodComp) == false)
					{
						processedTable.Add(prodComp, 0);

						if (GetComponentParentsPreProcessHandler != null)
							GetComponentParentsPreProcessHandler(prodComp, hashIdToProductComponent);

						ArrayList parentList = new ArrayList();
						System.Collections.IEnumerable children;
						// A component with a definition takes its children from that definition;
						// for a non-StandardRef, ComponentDefinition returns the component itself.
						if (prodComp.ComponentDefinition != null)
						{
							children = prodComp.ComponentDefinition.Children;
						}
						else
						{
							children = prodComp.Children as System.Collections.IEnumerable;
						}

						if (children != null)
						{
							foreach (ProductComponent child in children)
							{
								ProductComponent firstComponent = null;
								// The first object seen for an Id is kept and reused for later
								// occurrences, so every parent list points to one shared instance
								// per Id.
								if (hashIdToProductComponent.Contains(child.Id))
								{
									firstComponent = hashIdToProductComponent[child.Id] as ProductComponent; // get the value of this one, add to current parent list
								}
								else
								{
									hashIdToProductComponent[child.Id] = child;
									firstComponent = child;
								}
								parentList.Add(firstComponent);
								// The child as enumerated is queued, not firstComponent, so a
								// second object with the same Id is also expanded.
								processingQueue.Enqueue(child);	
							}

							// The post handler runs only when a children collection exists; a
							// component with null children never gets this callback.
							if (GetComponentParentsPostProcessHandler != null)
								GetComponentParentsPostProcessHandler(prodComp, parentList, hashIdToProductComponent);
						}
					}
				}
			}
		}
		#endregion
	}
		

	#endregion 
}
