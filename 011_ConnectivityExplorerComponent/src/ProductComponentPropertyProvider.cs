/*
 * Supplies an explorer grid with property definitions, per-component values, cell text, tooltips,
 * header images and column layouts for ProductComponent objects. GetPropertyValues passes the
 * requested definitions to GetExplorerObjectProperties. That method fetches the values a component
 * needs from the server in one batched call and attaches them to the components. It then reads the
 * values back into a per-component Hashtable and fills in the columns it computes itself, such as
 * status letters, quantity, file name and date or time splits. GetCellTextOverride and GetDataTip
 * turn those stored values into display text, and the GridState subclasses key their image lists
 * by the same value strings.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;

using Connectivity.Application.VaultBase;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Component;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Component
{
	using Component = Connectivity.Services.Component.Component;

	/// <summary>
	/// Provides property definitions and values for product components.
	/// </summary>
	public class ProductComponentPropertyProvider : PropertyProvider,
		PropertyProvider.IPropertyDefinitionProvider, PropertyProvider.IPropertyValueProvider
	{
		/// <summary>
		/// Keys of columns whose values this provider computes itself, not read directly from the
		/// server; the matching ID constants are all zero.
		/// </summary>
		public const long PROP_QUANTITY_ID = 0;
		public const string PROP_QUANTITY_KEY = "Quantity!E31905A7-D4FF-4981-99AF-1E97276025F9!string";
		public const long PROP_FILENAME_ID = 0;
		public const string PROP_FILENAME_KEY = "FileName!7BAF2BB8-20A6-477e-89FD-FAA29EA9E304!string";
		public const long PROP_COMP_STATUS_ID = 0;
		public const string PROP_COMP_STATUS_KEY = "CompStatus!914B7AD0-3534-41cb-BACF-56D085A5F9D9!string";
		public const long PROP_TYPE_ICON_ID = 0;
		public const string PROP_TYPE_ICON_KEY = "TypeIcon!F154D58F-1252-43f5-A3EF-5390DDAB4F4F!string";
		/// <summary>
		/// Keys of server-side component properties; several computed columns copy or derive their
		/// values from these.
		/// </summary>
		public const string PROP_SERVER_NAME_KEY = "Component!2!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar";
		public const string PROP_SERVER_MAT_KEY = "Component!20!32853f0f-3444-11d1-9e93-0060b03c1ca6!nvarchar";
		public const string PROP_SERVER_PARTNUM_KEY = "Component!2!95ae2f83-9a10-45ab-8c7a-fe7096ef8659!nvarchar";
		public const string PROP_SERVER_TYPE_KEY = "Component!3!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar";
		public const string PROP_SERVER_CREATED_BY = "Component!1!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar";
		public const string PROP_SERVER_CREATE_DATE = "Component!0!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!datetime";
		public const string PROP_SERVER_COMMENTS = "Component!6!f29f85e0-4ff9-1068-ab91-08002b27b3d9!nvarchar";
		public const string PROP_SERVER_MULTIPLE_DEFS_KEY = "Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit";

		/// <summary>
		/// When true, GetExplorerObjectProperties recomputes the multiple-definitions flag for each
		/// component whose value table already holds that key.
		/// </summary>
		bool m_isHierarchial = false;
		public ProductComponentPropertyProvider(string name) : base(typeof(ProductComponent))
		{
			CommonConstructor(name);
		}
		public ProductComponentPropertyProvider(string name, bool isHierarchial)
			: base(typeof(ProductComponent))
		{
			m_isHierarchial = isHierarchial;
			CommonConstructor(name);
		}

		/// <summary>
		/// Registers this instance as both the value and the definition provider of the base
		/// PropertyProvider, so the base class routes its lookups back into the methods below.
		/// </summary>
		private void CommonConstructor(string name)
		{
			Name = name;
			ValueProvider = this;
			DefinitionProvider = this;
		}

		#region IPropertyDefinitionProvider Members

		/// <summary>
		/// Delegates to ProductDataModel for the definition list.
		/// </summary>
		public virtual PropertyDefinitions LoadDefinitions()
		{
			return ProductDataModel.GetPropertyDefinitionList();
		}

		/// <summary>
		/// Loads a list of property definitions from the specified source
		/// </summary>
		/// <param name="source">Defines where property list is to be retrieved from</param>
		/// <returns>List of property definitions</returns>
		public virtual PropertyDefinitions LoadDefinitions(
			PropertyDefinition.PropertyDefinitionSource source)
		{
			throw new NotImplementedException("LoadDefinitions by Source is not yet " +
				"implemented for this provider");
		}

		public System.Collections.Generic.IList<PropertyDefinition> AddUserDefinedDefinitions(System.Collections.Generic.IList<PropertyDefinition> defs)
		{
			throw new NotImplementedException("AddUserDefinedDefinitions not yet implemented for this provider");
		}

		public void UpdateUserDefinedDefinition(PropertyDefinition def)
		{
			throw new NotImplementedException("UpdateUserDefinedDefinition not yet implemented for this provider");
		}

		public void DeleteUserDefinedDefinitions(System.Collections.Generic.IEnumerable<PropertyDefinition> defs)
		{
			throw new NotImplementedException("DeleteUserDefinedDefinitions not yet implemented for this provider");
		}

		public System.Collections.Generic.IEnumerable<PropertyConstraint> LoadConstraints()
		{
			throw new NotImplementedException("LoadConstraints not yet implemented for this provider");
		}

		public PropertyConstraint AddConstraint(PropertyDefinition def, PropertyConstraint constraint)
		{
			throw new NotImplementedException("AddConstraint not yet implemented for this provider");
		}

		public void UpdateConstraint(PropertyDefinition def, PropertyConstraint constraint)
		{
			throw new NotImplementedException("UpdateConstraint not yet implemented for this provider");
		}

		public void DeleteConstraint(PropertyDefinition def, PropertyConstraint constraint)
		{
			throw new NotImplementedException("DeleteConstraint not yet implemented for this provider");
		}

		#endregion

		#region IPropertyValueProvider Members

		/// <summary>
		/// Only the Quantity column gets replacement text; returning null leaves the grid's normal
		/// text in place. A DBNull or 0.0 quantity shows as "-", while 2.0 returns null and
		/// displays normally.
		/// </summary>
		public virtual string GetCellTextOverride(IExplorerObject explorerObject,
			PropertyDefinition propDef, string strCurrentValue, object currentValue)
		{
			string str = propDef.Key;
			double zeroQuantity;
			switch (str)
			{
				case PROP_QUANTITY_KEY:
					if (currentValue == DBNull.Value)
						return "-";
					zeroQuantity = Convert.ToDouble(currentValue);
					if (zeroQuantity == 0.0)
						return "-";
					break;
			}
			return null;
		}

		/// <summary>
		/// Builds the tooltip from the status letter that GetExplorerObjectProperties stores ("M",
		/// "O", "N", "L"); "X" and any other letter leave the tip null. For the
		/// multiple-definitions column a tip appears only when the cell text equals
		/// true.ToString().
		/// </summary>
		public virtual string GetDataTip(IExplorerObject explorerObject, PropertyDefinition propDef,
			object currentCellValue, string strCurrentValue)
		{
			string tip = null;
			string str = propDef.Key;
			switch (str)
			{
				case PROP_COMP_STATUS_KEY:                /* Status */
					ProductComponent prodComp = explorerObject as ProductComponent;
					FileVersion fileVer = null;
					// The "M" and "O" cases format this primary file version's create date into
					// resource strings, and "O" also adds its creating user name.
					if (prodComp != null) { fileVer = prodComp.PrimaryFileVersion; }
					switch (strCurrentValue)
					{
						case "M":    // Checked out by you
							tip = string.Format(CompUtilities.ResourceUtil.GetString("productStatusCheckedOutYou"), Utilities.FormatDateTime(fileVer.CreateDate));
							break;
						case "O":    // Checked out by another user
							tip = string.Format(CompUtilities.ResourceUtil.GetString("productStatusCheckedOutOther"),
								fileVer.CreateUserName, Utilities.FormatDateTime(fileVer.CreateDate));
							break;
						case "N":    // Not checked out
							tip = CompUtilities.ResourceUtil.GetString("productStatusNotCheckedOut");
							break;
						case "L":    // Locked
							tip = CompUtilities.ResourceUtil.GetString("productStatusLocked");
							break;
					}
					break;
				case PROP_SERVER_MULTIPLE_DEFS_KEY:
					if (strCurrentValue == true.ToString())
						tip = CompUtilities.ResourceUtil.GetString("HasMultipleFiles");
					break;
			}
			return tip;
		}

		/// <summary>
		/// Runs the whole retrieval synchronously and reports it as a single progress event at 100,
		/// carrying both the values and the definitions that were asked for.
		/// </summary>
		public void GetPropertyValues(BackgroundWorker worker, PropertyRetrievalArguments args)
		{
			PropertyRetrievalIncrementalResults iRes = new PropertyRetrievalIncrementalResults();

			iRes.Values = GetPropertyValues(args);
			iRes.Definitions = args.Definitions;
			worker.ReportProgress(100, iRes);
		}

		/// <summary>
		/// The results Hashtable maps each ProductComponent to its own Hashtable of property key to
		/// value, then is wrapped into PropertyRetrievalValues.
		/// </summary>
		public virtual PropertyRetrievalValues GetPropertyValues(PropertyRetrievalArguments args)
		{
			Hashtable results = new Hashtable();
			GetExplorerObjectProperties(args.RetrievalObjects, args.Definitions, results);
			return PropertyRetrievalValues.FromHashtable(results);
		}

		#endregion

		#region Explorer object helpers

		/// <summary>
		/// Works in phases: split the definitions into those passed to the components and
		/// Server-source ones handled afterwards, map ids to components, collect needed ids, make
		/// one server call, copy the values into results, then compute the remaining columns.
		/// Existing per-component tables in results are reused, not replaced.
		/// </summary>
		public virtual void GetExplorerObjectProperties(IEnumerable explorerObjects,
			IEnumerable properties, Hashtable results)
		{
			//// <Property Id, Key>
			Hashtable propIdToKeyTable = new Hashtable();
			//// <Key, PropertyDefinition>
			Hashtable propKeyTable = new Hashtable();
			//// <PropertyDefinition>
			ArrayList extendedPropDefList = new ArrayList();
			//// <DerivedKey, BaseKey>
			Hashtable derivedMapping = new Hashtable();
			// Maps a computed column key to a server key whose value it copies when it has no date
			// split of its own; for example the CheckInDate column receives whatever was stored
			// under PROP_SERVER_CREATE_DATE.
			derivedMapping["FileName!629B48CA-AD53-45f5-83FD-0B02574DAB20!string"] = PROP_SERVER_NAME_KEY;       // Name
			derivedMapping["CheckInDate!A4FEACBE-68E6-4d7e-BAF5-7CFB4C0BFF63!datetime"] = PROP_SERVER_CREATE_DATE;    // CreateDate
			derivedMapping["Comment!7EB3A061-3D76-419e-8F7E-F124D705A28B!string"] = PROP_SERVER_COMMENTS;       // Comments
			derivedMapping["UserName!286334D3-C8FA-4eeb-A485-238D2FABECE4!string"] = PROP_SERVER_CREATED_BY;       // CreateUserName

			ArrayList props = new ArrayList();
			foreach (PropertyDefinition def in properties)
			{
				// Definitions whose Source is not Server go into both lookup tables, so each
				// server item can be matched back by property id, then key, then definition.
				if (def.Source != PropertyDefinition.PropertyDefinitionSource.Server)
				{
					propIdToKeyTable[def.Id] = def.Key;
					propKeyTable[def.Key] = def;
					props.Add(def);
				}
				else
				{
					// A mapped Server-source definition pulls in its base definition from the base
					// provider's Definitions, so the base value gets fetched; the id check stops
					// the base being added twice.
					if (derivedMapping.Contains(def.Key))
					{
						PropertyDefinition baseDef = Definitions[derivedMapping[def.Key].ToString()];
						if (!propIdToKeyTable.Contains(baseDef.Id))
						{
							propIdToKeyTable[baseDef.Id] = baseDef.Key;
							propKeyTable[baseDef.Key] = baseDef;
							props.Add(baseDef);
						}
					}
					extendedPropDefList.Add(def);

					// "!timeonly" and "!dateonly" are both 9 characters, so the Substring removes
					// exactly the suffix; "Foo!datetime!dateonly" yields the base key
					// "Foo!datetime", which is added so its value is fetched.
					if (def.Key.EndsWith("!timeonly") || def.Key.EndsWith("!dateonly"))
					{
						//// Cache the base prop for customization
						PropertyDefinition baseDef = Definitions[def.Key.Substring(0, def.Key.Length - 9)];

						if (!props.Contains(baseDef))
							props.Add(baseDef);

						propIdToKeyTable[baseDef.Id] = baseDef.Key;
						propKeyTable[baseDef.Key] = baseDef;
					}

					// A declared BaseProperty is also added to the fetch list and both lookup
					// tables, without duplicating it in props.
					if (def.BaseProperty != null)
					{
						if (!props.Contains(def.BaseProperty))
							props.Add(def.BaseProperty);

						propIdToKeyTable[def.BaseProperty.Id] = def.BaseProperty.Key;
						propKeyTable[def.BaseProperty.Key] = def.BaseProperty;
					}
				}
			}

			//// Map component ids to components and their definitions
			Hashtable compTab = new Hashtable();
			// Indexes each component and its ComponentDefinition by Id, so a server item carrying
			// either id resolves to an object; the first object seen for an id is kept.
			foreach (IExplorerObject obj in explorerObjects)
			{
				ProductComponent prodComp = null;
				prodComp = obj as ProductComponent;
				if (prodComp != null)
				{
					if (!compTab.Contains(prodComp.Id))
					{
						compTab.Add(prodComp.Id, prodComp);
					}

					ProductComponent component = prodComp.ComponentDefinition;
					if (component != null && !compTab.Contains(component.Id))
					{
						compTab.Add(component.Id, component);
					}
				}
			}

			//// Collect the properties that must be fetched from the server
			ArrayList typeList = new ArrayList();
			ArrayList propList = new ArrayList();
			// First pass: guarantees every component has a results table and calls
			// GetNeededProperties with a null value table, collecting into typeList and propList
			// the ids that are then sent to the server together.
			foreach (IExplorerObject obj in explorerObjects)
			{
				ProductComponent prodComp = obj as ProductComponent;
				if (prodComp != null)
				{
					Hashtable propValues = results[prodComp] as Hashtable;
					if (propValues == null)
					{
						propValues = new Hashtable();
						results[prodComp] = propValues;
					}
					prodComp.GetNeededProperties(props, null, typeList, propList, true);
				}
			}

			// One batched call for all components; each returned item is matched to its component
			// through compTab and to its definition through the id-to-key and key-to-definition
			// tables, then attached with AddProperty.
			ArrayList arr = Components.GetProperties((long[])typeList.ToArray(typeof(long)), (long[])propList.ToArray(typeof(long)));
			foreach (Component.Property.Item item in arr)
			{
				ProductComponent prodComponent = compTab[item.ComponentId] as ProductComponent;
				string key = (string)propIdToKeyTable[item.PropertyDefinitionId];
				PropertyDefinition def = (PropertyDefinition)propKeyTable[key];
				prodComponent.AddProperty(new PropertyItem(prodComponent.Id,
					def, item.Value));
			}

			//// Get new values from object
			foreach (IExplorerObject obj in explorerObjects)
			{
				// Second pass over the same components, now giving GetNeededProperties each
				// component's value table so the values just attached are copied into results.
				ProductComponent prodComp = obj as ProductComponent;
				if (prodComp != null)
				{
					Hashtable propValues = results[prodComp] as Hashtable;
					if (propValues == null)
					{
						propValues = new Hashtable();
						results[prodComp] = propValues;
					}
					prodComp.GetNeededProperties(props, propValues, typeList, propList, true);
				}
			}

			foreach (IExplorerObject obj in explorerObjects)
			{
				ProductComponent prodComp = obj as ProductComponent;
				if (prodComp != null)
				{
					//// Make sure the multiple properties flag is set;

					Hashtable propValues = results[prodComp] as Hashtable;
					// Only in hierarchical mode, and only when the key was already requested: the
					// flag becomes true for a Standard component with more than one component
					// definition, and false otherwise.
					if (this.m_isHierarchial)
					{
						if (propValues.ContainsKey(PROP_SERVER_MULTIPLE_DEFS_KEY))
						{
							ProductComponent rootComponent = obj as ProductComponent;
							if (rootComponent != null && rootComponent.Type == Component.ComponentType.Standard
								&& rootComponent.NumComponentDefinitions > 1)
							{
								propValues[PROP_SERVER_MULTIPLE_DEFS_KEY] = true;
							}
							else
							{
								propValues[PROP_SERVER_MULTIPLE_DEFS_KEY] = false;
							}

						}
					}

					// Fills every Server-source definition collected earlier, using values already
					// present in this component's table.
					foreach (PropertyDefinition extendedDef in extendedPropDefList)
					{
						if (extendedDef.Key.EndsWith("!timeonly") || extendedDef.Key.EndsWith("!dateonly"))
						{
							PropertyDefinition baseDef = Definitions[extendedDef.Key.Substring(0, extendedDef.Key.Length - 9)];
							// DateTime.MinValue marks a missing base value. "!dateonly" keeps the
							// date at midnight; "!timeonly" keeps only hour and minute on
							// 1/1/0001, so 14:37:52 becomes 14:37.
							DateTime dt = DateTime.MinValue;
							object value = propValues[baseDef.Key];
							if (value != null)
							{
								dt = Convert.ToDateTime(propValues[baseDef.Key]);
							}
							if (dt != DateTime.MinValue)
							{
								if (extendedDef.Key.EndsWith("!dateonly"))
								{
									propValues[extendedDef.Key] = dt.Date;
								}
								else if (extendedDef.Key.EndsWith("!timeonly"))
								{
									DateTime time = new DateTime(1, 1, 1, dt.Hour, dt.Minute, 0);
									propValues[extendedDef.Key] = time;
								}
							}
							else
							{
								// With no usable base date, the column copies its mapped server
								// value when derivedMapping has one, otherwise it is set to
								// DBNull.
								if (derivedMapping.Contains(extendedDef.Key))
								{
									propValues[extendedDef.Key] = propValues[derivedMapping[extendedDef.Key]];
								}
								else
								{
									propValues[extendedDef.Key] = DBNull.Value;
								}
							}
						}
						else if (extendedDef.Key == PROP_TYPE_ICON_KEY)
						{
							// Stores the enum name, which matches the keys of the type icon image
							// list in ProductComponentGridState.
							propValues[extendedDef.Key] = prodComp.Type.ToString();
						}
						else
						{
							switch (extendedDef.Key)
							{
								// No value is written for this key here.
								case "Icon!C59AB699-CA76-442d-9F38-673002ACCE15!image":
									break;
								// Stored as a double so GetCellTextOverride can show zero as "-".
								case PROP_QUANTITY_KEY:
									double quantity = 0;
									if (prodComp != null)
									{
										quantity = prodComp.UsageCount;
									}
									propValues[extendedDef.Key] = quantity;
									break;
								// Name of the definition's primary file version, or an empty
								// string when the component has no definition.
								case PROP_FILENAME_KEY:
									ProductComponent definition = prodComp.ComponentDefinition;
									if (definition != null)
										propValues[extendedDef.Key] = definition.PrimaryFileVersion.Name;
									else
										propValues[extendedDef.Key] = string.Empty;
									break;
								// Status letters: "L" when locked, which is checked before
								// checkout; "M" when checked out by the current connection's user
								// ID; "O" when checked out by anyone else; "N" when not checked
								// out; "X" when there is no definition file version.
								case PROP_COMP_STATUS_KEY:
									FileVersion defFileVer = prodComp.DefinitionFileVersion;
									if (defFileVer != null)
									{
										File file = defFileVer.File;
										if (file.Locked)
										{
											propValues[extendedDef.Key] = "L";
										}
										else if (file.CheckedOut)
										{
											if (VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext.UserID != file.CheckedOutUserId)
											{
												propValues[extendedDef.Key] = "O";
											}
											else
											{
												propValues[extendedDef.Key] = "M";
											}
										}
										else
										{
											propValues[extendedDef.Key] = "N";
										}
									}
									else
									{
										propValues[extendedDef.Key] = "X";
									}
									break;
								default:
									// Any other key copies its mapped server value if
									// derivedMapping has one, and is otherwise left untouched.
									if (derivedMapping.Contains(extendedDef.Key))
									{
										propValues[extendedDef.Key] = propValues[derivedMapping[extendedDef.Key]];
									}
									break;
							}
						}
					}
				}
			}
		}

		#endregion

		#region Property Image handling

		/// <summary>
		/// Only the multiple-definitions, type icon and status columns get a header image; the
		/// status image follows UseLargeStatusIcons, and every other column gets null.
		/// </summary>
		public virtual Image GetPropertyHeaderImage(PropertyDefinition propDef)
		{
			Image img = null;

			if (propDef.Key == PROP_SERVER_MULTIPLE_DEFS_KEY)
			{
				img = FrameworkImages.GetImage(FrameworkImages.ImageIds16.Asterisk);
			}
			else if (propDef.Key == PROP_TYPE_ICON_KEY)
			{
				img = VaultImages.GetImage(VaultImages.ImageIds16.NewComponent);
			}
			else if (propDef.Key == PROP_COMP_STATUS_KEY)
			{
				if (UseLargeStatusIcons.Setting)
				{
					img = DocumentImages.GetImage(DocumentImages.ImageIds16.FileMCO_LG);
				}
				else
				{
					img = DocumentImages.GetImage(DocumentImages.ImageIds16.FileMCO);
				}
			}
			return img;
		}

		#endregion

		#region persistent grid state

		/// <summary>
		/// The search and where-used contexts get their own column layouts; "Product View TreeList"
		/// and any unknown context fall through to ProductComponentGridState.
		/// </summary>
		public virtual Type GetPersistentGridStateType(string context)
		{
			switch (context)
			{
				case "Product View TreeList":
					break;
				case "AdvancedSearch":
					return typeof(AdvancedComponentSearchGridState);
				case "SearchFolder":
					return typeof(AdvancedComponentSearchGridState);
				case "ProductComponentViewWhereUsedTreeList":
					return typeof(ComponentWhereUsedGridState);
				default:
					break;
			}
			return typeof(ProductComponentGridState);
		}

		#endregion
		#region IPropertyEditor
		/// <summary>
		/// The getter returns null and the setter ignores its value.
		/// </summary>
		public IPropertyEditor PropertyEditor
		{
			get { return null; }
			set { }
		}
		#endregion
	}
	/// <summary>
	/// Registers fixed-width icon columns whose image lists map a cell's value string to an image;
	/// the status list is filled separately by ResetMetaData so it can follow the large-icons
	/// setting.
	/// </summary>
	public class ProductComponentGridState : GridState
	{
		public ProductComponentGridState()
		{
			// Status
			ExplorerImageList li2 = new ExplorerImageList();
			GridState.ColumnMetaData md = new GridState.ColumnMetaData();
			md.FixedWidth = 20;
			md.ExplorerImageList = li2;
			ColumnSetupInfo.Add("CompStatus!914B7AD0-3534-41cb-BACF-56D085A5F9D9!string", md);     // Status

			// Multiple defs flag
			md = new GridState.ColumnMetaData();
			md.FixedWidth = 20;
			ExplorerImageList li3 = new ExplorerImageList();
			// Keyed by true.ToString(), so the asterisk appears only for cells whose flag is true.
			li3.AddImage(FrameworkImages.GetImage(FrameworkImages.ImageIds16.Asterisk), true.ToString());
			md.ExplorerImageList = li3;
			ColumnSetupInfo.Add("Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit", md); // Multiple definitions flag	

			md = new GridState.ColumnMetaData();
			md.FixedWidth = 20;
			ExplorerImageList li1 = new ExplorerImageList();
			// Keys are ComponentType names, matching what GetExplorerObjectProperties writes for
			// the type icon column; Unknown and Standard show a question mark instead.
			li1.AddImage(VaultImages.GetImage(VaultImages.ImageIds16.NewComponent), Component.ComponentType.Assembly.ToString());
			li1.AddImage(VaultImages.GetImage(VaultImages.ImageIds16.NewComponent), Component.ComponentType.Part.ToString());
			li1.AddImage(VaultImages.GetImage(VaultImages.ImageIds16.NewComponent), Component.ComponentType.Reference.ToString());
			li1.AddImage(FrameworkImages.GetImage(FrameworkImages.ImageIds16.Question), Component.ComponentType.Unknown.ToString());
			li1.AddImage(FrameworkImages.GetImage(FrameworkImages.ImageIds16.Question), Component.ComponentType.Standard.ToString());
			md.ExplorerImageList = li1;
			ColumnSetupInfo.Add("TypeIcon!F154D58F-1252-43f5-A3EF-5390DDAB4F4F!string", md);    // Type Icon

			// ResetMetaData finds the status entry by key, so it runs only after that entry has
			// been added above.
			ResetMetaData();
		}

		/// <summary>
		/// The default layout is Name, Status, Multiple definitions and Quantity, followed by the
		/// metadata refresh and the Quantity alignment.
		/// </summary>
		public override void Reset()
		{
			base.Reset();

			Columns.Clear();
			Columns.Add("Component!2!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar");    // Name
			Columns.Add("CompStatus!914B7AD0-3534-41cb-BACF-56D085A5F9D9!string");        // Status
			Columns.Add("Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit");        // Multiple definitions
			Columns.Add("Quantity!E31905A7-D4FF-4981-99AF-1E97276025F9!string");        // Quantity
			ResetMetaData();
			SetDefaultColumnProperties();
		}

		/// <summary>
		/// Clearing the list before refilling it means repeated calls, such as after the
		/// large-icons setting changes, leave one image per status letter.
		/// </summary>
		public override void ResetMetaData()
		{
			GridState.ColumnMetaData md = ColumnSetupInfo["CompStatus!914B7AD0-3534-41cb-BACF-56D085A5F9D9!string"] as GridState.ColumnMetaData;    // Status
			md.ExplorerImageList.Clear();
			ExplorerImageList li = md.ExplorerImageList;
			if (UseLargeStatusIcons.Setting)
			{
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.FileMCO_LG), "M");    // Checked Out Me
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.FileCO_LG), "O");     // Checked Out
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.File_LG), "N");       // Not Checked Out
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.FileLock_LG), "L");     // Locked
			}
			else
			{
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.FileMCO), "M");    // Checked Out Me
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.FileCO), "O");     // Checked Out
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.File), "N");       // Not Checked Out
				li.AddImage(DocumentImages.GetImage(DocumentImages.ImageIds16.FileLock), "L");     // Locked
			}
		}

		/// <summary>
		/// Aligns Quantity to the far side of its cell; nothing changes if that column is absent.
		/// </summary>
		protected void SetDefaultColumnProperties()
		{
			GridColumnData col = Columns.Find("Quantity!E31905A7-D4FF-4981-99AF-1E97276025F9!string");    // Quantity

			if (col != null)
			{
				col.Alignment = GridState.GridColumnData.ColumnAlignment.Far;
			}
		}
	}

	/// <summary>
	/// Layout used for the AdvancedSearch and SearchFolder contexts.
	/// </summary>
	public class AdvancedComponentSearchGridState : ProductComponentGridState
	{
		public AdvancedComponentSearchGridState()
		{
		}
		/// <summary>
		/// Starts from the base columns, puts the type icon first and drops Multiple definitions
		/// and Quantity, leaving TypeIcon, Name and Status.
		/// </summary>
		public override void Reset()
		{
			base.Reset();

			Columns.Insert(0, "TypeIcon!F154D58F-1252-43f5-A3EF-5390DDAB4F4F!string");
			GridState.GridColumnData c1 = Columns.Find("Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit");		// Multiple definitions
			if (c1 != null)
			{
				Columns.Remove(c1);
			}
			GridState.GridColumnData c2 = Columns.Find("Quantity!E31905A7-D4FF-4981-99AF-1E97276025F9!string");		// Quantity
			if (c2 != null)
			{
				Columns.Remove(c2);
			}
		}
	}

	/// <summary>
	/// Layout used for the where-used tree list context.
	/// </summary>
	public class ComponentWhereUsedGridState : ProductComponentGridState
	{
		public ComponentWhereUsedGridState()
		{
		}

		/// <summary>
		/// base.Reset runs first so its metadata refresh still applies, then the column list is
		/// replaced with Name, Status and Multiple definitions.
		/// </summary>
		public override void Reset()
		{
			base.Reset();

			Columns.Clear();
			Columns.Add("Component!2!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar");	// Name
			Columns.Add("CompStatus!914B7AD0-3534-41cb-BACF-56D085A5F9D9!string");		// Status
			Columns.Add("Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit");		// Multiple definitions
		}
	}
}
