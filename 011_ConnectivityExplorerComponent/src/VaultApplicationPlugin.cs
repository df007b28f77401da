/*
 * Registers product component support with the explorer host through the plugin interface. The
 * constructor puts the file general tab first for files. Initialize adds a property provider and
 * copies stock grid column metadata. The list properties supply one object type, no navigation
 * items and two admin tabs. LoadComplete adds a product view and search folder types to the
 * DocFolder object type, if it is found.
 */
using System;
using System.Collections;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Connectivity.Application.VaultBase;

namespace Connectivity.Explorer.Component
{
	public class VaultApplicationPlugin : IVaultApplicationBasePlugin
	{
		/// <summary>
		/// One shared instance serves both as the provider's search provider and as the entry in
		/// ExplorerObjectTypes.
		/// </summary>
		protected ProductComponentObjectType m_productComponentObjectType = 
			new ProductComponentObjectType();
		public VaultApplicationPlugin()
		{
			TabManager.InsertPage(typeof(Services.Document.File), typeof(FileGeneralTabControl), TabManager.Index.First);
		}

		#region IVaultApplicationPlugin Members
		public void Initialize()
		{
			PropertyProvider provider = new ProductComponentPropertyProvider(typeof(ProductComponent).FullName);
			provider.SearchProvider = m_productComponentObjectType;
			provider.Name = m_productComponentObjectType.Name;
			ExplorerApp.PropertyManager.AddProvider(provider);

			ProductComponentGridState gridState = new ProductComponentGridState();
			// Each column setup entry becomes stock metadata; a value that is not ColumnMetaData
			// is passed as null by the as-cast.
			foreach (DictionaryEntry entry in gridState.ColumnSetupInfo)
			{
				AdvancedAnySearchGridState.AddStockMetaData(entry.Key, entry.Value as GridState.ColumnMetaData);
			}

		}

		public ArrayList ExplorerObjectTypes
		{
			get
			{
				// Each get builds a new list, so callers never share one.
				ArrayList arrayList = new ArrayList();
				arrayList.Add(m_productComponentObjectType);
				return arrayList;
			}
		}

		public ArrayList NavigationItems
		{
			get
			{
				ArrayList arrayList = new ArrayList();

				return arrayList;
			}
		}

		public ArrayList AdministrationTabs
		{
			get
			{
				ArrayList arrayList = new ArrayList();
				// Each get creates new admin controls.
				arrayList.Add(new Admin.CompPropertiesControl());
				arrayList.Add(new Admin.TemplatesControl());

				return arrayList;
			}
		}

		public void LoadComplete()
		{
			IExplorerObjectType objType = ExplorerApp.Application.ExplorerTypeManager[typeof(DocFolder)];
			if (objType != null)
			{
				MultiViewControl allViews = objType.ViewProvider.Control as MultiViewControl;

				// The product view is added only when the DocFolder view control is a
				// MultiViewControl.
				if ( allViews != null )
				{
                    IExplorerControl viewProductControl = new ProductViewControl(allViews.CaptionBar);
                    allViews.AddView(viewProductControl, CompUtilities.ResourceUtil.GetString("ProductViewControl"), typeof(ProductComponent), true );
				}

				FolderObjectType folderType = objType as FolderObjectType;
				if (folderType != null)
				{
					IExplorerTreenode iSearchFolder = folderType.GetSearchFolder();
					SaveSearchFolder theSearchFolder = iSearchFolder as SaveSearchFolder;
					// Both IExplorerObject and ProductComponent are registered with the saved
					// search folder.
					if(theSearchFolder != null)
					{
						theSearchFolder.AddType(typeof(IExplorerObject));
						theSearchFolder.AddType(typeof(ProductComponent));
					}
				}
			}
		}

		/// <summary>
		/// Nothing is released here.
		/// </summary>
		public void Uninitialize()
		{
		}
		#endregion
	}
}
