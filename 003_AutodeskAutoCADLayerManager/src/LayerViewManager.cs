/*
 * Keeps one drawing database's layers and layer filters loaded for editing, pushing the current
 * filter and display options to a LayerView. Initialize must run after construction: it loads
 * saved options, may erase oversized filter dictionaries, starts a transaction that stays open,
 * maps the filter tree to LayerFilterProxy objects (skipped when reacquiring) and wraps every
 * layer table record in a LayerRecord. Edits then go through the same transaction, and
 * filterProxyMap_ keeps one proxy per filter. Commit writes the filter tree back, regenerates
 * modified layers, saves options, commits and can start over. Events report changes of current
 * layer, current filter and added or removed filters.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Design;
using System.Security.Permissions;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using TransactionManager = Autodesk.AutoCAD.DatabaseServices.TransactionManager;

namespace Autodesk.AutoCAD.LayerManager
{
  /// <summary>
  /// The configuration calls in LoadPersistentProperties and SavePersistentProperties pass this
  /// instance to OpenDialogSection, and the class carries this section name.
  /// </summary>
  [ConfigurationSectionName("LayerManager")]
  public class LayerViewManager : IDisposable
  {
    /// <summary>
    /// Native call GetImages uses to pull one icon out of the unmanaged image list handle a filter
    /// reports, drawn with the ILD_NORMAL flag.
    /// </summary>
    [DllImport("comctl32.dll")]
    static extern IntPtr ImageList_GetIcon(IntPtr himl, int i, int flags);
    private const int ILD_NORMAL = 0;

    /// <summary>
    /// Proxy currently shown; the CurrentFilter property dereferences it, so it must be non-null
    /// there.
    /// </summary>
    private LayerFilterProxy         currentFilter_;
    private LayerFilterProxy         rootFilter_;
    private LayerView                currentView_;
    /// <summary>
    /// LayerRecord wrappers for every record in the layer table, in table order, plus layers added
    /// later.
    /// </summary>
    private ArrayList                allLayers_;
    private Database                 currentDb_;
    private ViewportProxy            viewportProxy_;
    private LayerTable               layerTable_;
    private LayerRecord              currentLayer_;
    /// <summary>
    /// Open from Initialize until Commit or Dispose; the layer table and layer records are read
    /// through it.
    /// </summary>
    private Transaction              transaction_;
    /// <summary>
    /// Suffix counters for generated names; they start at 1 and only grow, so earlier numbers are
    /// not probed again.
    /// </summary>
    private int                      nextUniqueLayer_ = 1;
    private int                      nextUniqueFilter_ = 1;
    /// <summary>
    /// Set by each constructor and cleared by Dispose, so Current is the most recently built
    /// manager.
    /// </summary>
    private static LayerViewManager  current_;
    private int                      regenPending_;
    private int                      regenRequired_;
    /// <summary>
    /// Keyed by LayerFilter; gives each filter a single proxy so reference comparisons between
    /// proxies hold.
    /// </summary>
    private HybridDictionary         filterProxyMap_;
    private bool                     invertFilter_;
    private bool                     applyToToolbar_;
    private bool                     displayFiltersInLayerList_;
    private bool                     showLayerUsage_;
    private LinetypeCache            linetypeCache_;
    /// <summary>
    /// Cache of ImageMapEntry records that GetImages fills.
    /// </summary>
    private ArrayList                imageMap_ = new ArrayList();

    /// <summary>
    /// Records that the icon at originalIndex of the native list handle was copied to newIndex of a
    /// managed ImageList.
    /// </summary>
    private class ImageMapEntry
    {
      public IntPtr handle;
      public int originalIndex;
      public int newIndex;

      public ImageMapEntry() {}
    }

    internal const int NameColumn = 1;
    /// <summary>
    /// NamePropertyDescriptor sits at index 1 of the CreateLayerProperties array, the same value as
    /// NameColumn.
    /// </summary>
    internal const int PreferredRowHeight = 16;

    internal static LayerViewManager Current { get { return current_; } }

    internal LayerViewManager(Database db, ImageList imageList)
    {
      // Registers this instance as Current before Initialize has run; transaction_ is still null
      // here.
      current_ = this;
      viewportProxy_ = new ViewportProxy();
      currentDb_ = db;
      allLayers_ = new ArrayList();
      currentView_ = new LayerView(this);
    }

    public int RegenRequired { get { return regenRequired_; } set { regenRequired_ = value; } }

    internal void Initialize(Database db, bool reacquire)
    {
      // Snapshot handed to RegenLayers in Commit together with regenRequired_.
      regenPending_ = LayerUtilities.RegenPending;
      regenRequired_ = 0;

      LoadPersistentProperties();

      currentDb_ = db;

      // Check if the LAYERFILTERALERT sysvar is ON / NOTIFY and if ON reset
      // it to OFF and if NOTIFY popup the notification message after
      // erasing the excessive filters from the named objects dictionary:
      short iAlertVal = (short)Application.GetSystemVariable("LAYERFILTERALERT");
      // Only 1 and 2 start the check; 2 makes the first dictionary erase ask the user before
      // removing it.
      if (iAlertVal == 1 || iAlertVal == 2)
        CheckExecessiveFilterUsage(db, iAlertVal);

      Autodesk.AutoCAD.DatabaseServices.TransactionManager tm = currentDb_.TransactionManager;
      // Kept open on purpose; the layer table, layer records and new layers are read and written
      // through it until Commit.
      transaction_ = tm.StartTransaction();

      // On reacquire after Commit the existing filter proxies and rootFilter_ are kept and only
      // the layers are read again.
      if (!reacquire)
        ReloadFilters();

      ReloadLayers();
    }

    internal void ReloadLayers()
    {
      // Opened for read; _AddLayer upgrades it to write when a layer is added.
      layerTable_ =
        (LayerTable)transaction_.GetObject(
          currentDb_.LayerTableId,
          OpenMode.ForRead,
          false
        );

      // Clearing first keeps a reload from duplicating records.
      allLayers_.Clear();

      viewportProxy_.Initialize(currentDb_); // gets all SVPs

      foreach (ObjectId id in layerTable_)
      {
        LayerTableRecord ltr =
          (LayerTableRecord)transaction_.GetObject(
            id,
            OpenMode.ForRead,
            false
          );

        LayerRecord lr = new LayerRecord(ltr);
        allLayers_.Add(lr);
      }

      // Must follow the loop, because MapLayerIdToLayerRecord searches allLayers_.
      UpdateCurrentLayer();
      // Refreshes the view now that the layer list is filled; the filter load may have set the
      // view before any layers existed.
      currentView_.SetCurrentView(CurrentFilterProxy, DisplayFiltersInLayerList, InvertFilter);
    }

    public void ReloadFilters()
    {
      rootFilter_ = null;
      currentFilter_ = null;

      LayerFilterTree tree = currentDb_.LayerFilters;

      // A fresh map, so proxies from an earlier load are not reused.
      filterProxyMap_ = new HybridDictionary();
      LayerFilterProxy proxyRoot = MapFilterToProxy(tree.Root);
      proxyRoot.SetLayerArray(allLayers_);
      // rootFilter_ was just cleared, so the null parent stays null, no nesting happens and
      // AddExistingFilterProxy makes this proxy the root and the current filter.
      AddFilterProxy(null, proxyRoot);

      // A current entry that is not a LayerFilter gives null here and leaves the root current; the
      // map returns the same root proxy, so the setter then changes nothing.
      LayerFilter def = tree.Current as LayerFilter;
      if (def != null)
        CurrentFilterProxy = MapFilterToProxy(def);
      else
        CurrentFilterProxy = MapFilterToProxy(tree.Root);
    }

    /// <summary>
    /// Removes the named filter dictionary as a whole, not single filters. It does so only when it
    /// holds more than 100 entries and more entries than there are layers. For example, 150 filters
    /// and 80 layers remove it, while 150 filters and 200 layers keep it. A negative layerCount
    /// means the layers have not been counted yet. The count, or a negative value if it was not
    /// taken, is returned so a second call can reuse it.
    /// </summary>
    static private int EraseExcessiveFilters(
      Transaction t,
      LayerTable  layerTable,
      int layerCount,
      DBDictionary extDict,
      string filterDictionaryName,
      bool prompt
    )
    {
      if (extDict.Contains(filterDictionaryName))
      {
        ObjectId xdId = extDict.GetAt(filterDictionaryName);
        // The entry may point to a null, erased or invalid object; in those cases nothing is
        // counted or removed.
        if (!xdId.IsNull && !xdId.IsErased && xdId.IsValid)
        {
          DBDictionary xDictFilters =
            (DBDictionary)t.GetObject(xdId, OpenMode.ForRead);

          int filterCount = xDictFilters.Count;
          if (filterCount > 100)  // no need to process execessive filters test if we are over 100 filters
          {
            // Get the layer count if we previously haven't done so:
            if (layerCount < 0)
            {
              // Counts by walking the table; the enumerator is disposed in finally even if
              // MoveNext throws.
              IEnumerator e = layerTable.GetEnumerator();
              try
              {
                while (e.MoveNext())
                  layerCount++;
              }
              finally
              {
                ((IDisposable)e).Dispose();
              }
            }

            // Check the filter count against the layer count:
            if (filterCount > layerCount)
            {
              // Without prompting the dictionary is always removed; with prompting a No answer
              // keeps it.
              bool erase = true;
              if
              (
                prompt == true &&
                System.Windows.Forms.DialogResult.No == LayerViewManager.ShowMessage (
                   LocalResources.GetString ("TooManyFilters"),
                   MessageBoxButtons.YesNo
                )
              )
              {
                erase = false;
              }

              if (erase == true)
              {
                // Removes the whole entry from the extension dictionary, so extDict must be open
                // for write.
                extDict.Remove(xdId);
                return layerCount; // pass the count back to the calling function
              }
            }
          }
        }
      }

      // May still be negative when the dictionary was missing or held 100 filters or fewer, so the
      // second call counts for itself if needed.
      return layerCount;
    }

    // Check if the LAYERFILTERALERT sysvar is ON / NOTIFY and if ON reset
    // it to OFF and if NOTIFY popup the notification message after
    // erasing the excessive filters from the named objects dictionary:
    static private void CheckExecessiveFilterUsage(Database db, int iAlert)
    {
      // Start a transaction:
      using (Transaction tr = db.TransactionManager.StartTransaction())
      {
        // Open the LayerTable for read:
        LayerTable layertable =
          (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForRead, false);

        // Open the NOD for read:
        ObjectId niodId = layertable.ExtensionDictionary;
        // Without a valid extension dictionary nothing is checked, but the transaction is still
        // committed.
        if (!niodId.IsNull && !niodId.IsErased && niodId.IsValid)
        {
          // Opened for write because EraseExcessiveFilters may remove entries from it.
          DBDictionary nod =
            (DBDictionary)tr.GetObject(niodId, OpenMode.ForWrite);

          bool prompt = (iAlert == 2) ? true : false;

          // Erase excessive filters from the ACAD_LAYERFILTERS dictionary:
          int layerCount = EraseExcessiveFilters(tr, layertable, -1, nod,
                                                 "ACAD_LAYERFILTERS",prompt);
          // Erase excessive filters from the ACLYDICTIONARY dictionary:
          {
            // The second dictionary never prompts and reuses the layer count from the first call.
            EraseExcessiveFilters(tr, layertable, layerCount, nod,
                                  "ACLYDICTIONARY",false);
          }
        }
        // Uses its own short transaction, since Initialize calls this before transaction_ is
        // started.
        tr.Commit();
      }
    }

    internal void UpdateCurrentLayer()
    {
      // Becomes null when the CLAYER id is not among the loaded records.
      currentLayer_ = MapLayerIdToLayerRecord(currentDb_.Clayer);
    }

    private void LoadPersistentProperties()
    {
      // Any failure is swallowed, and every field not yet read keeps its previous value.
      try
      {
        invertFilter_ = LayerUtilities.InvertLayerFilter;
        applyToToolbar_ = LayerUtilities.ApplyLayerFilterToToolbar;
        short val = (short) Application.GetSystemVariable("SHOWLAYERUSAGE");
        showLayerUsage_ = (val == 1);

        // The present value is the default, so a missing setting leaves it unchanged.
        using (IConfigurationSection cs = Application.UserConfigurationManager.OpenDialogSection(this))
          DisplayFiltersInLayerList = (bool)cs.ReadProperty("DisplayFiltersInLayerList", DisplayFiltersInLayerList);
      }
      catch(System.Exception)
      {
      }
    }

    /// <summary>
    /// Writes back the options LoadPersistentProperties reads; unlike loading, failures propagate
    /// to the caller.
    /// </summary>
    private void SavePersistentProperties()
    {
      using (IConfigurationSection cs = Application.UserConfigurationManager.OpenDialogSection(this))
        cs.WriteProperty("DisplayFiltersInLayerList", DisplayFiltersInLayerList);

      LayerUtilities.InvertLayerFilter = invertFilter_;
      LayerUtilities.ApplyLayerFilterToToolbar = applyToToolbar_;
      Application.SetSystemVariable("SHOWLAYERUSAGE", (short) (showLayerUsage_ ? 1 : 0));
    }

    /// <summary>
    /// Creates a proxy the first time a filter is seen and returns that same proxy afterwards; a
    /// null filter, such as the root's parent, gives null.
    /// </summary>
    internal LayerFilterProxy MapFilterToProxy(LayerFilter filter)
    {
      if (filter == null)
        return null;

      if (!filterProxyMap_.Contains(filter))
        filterProxyMap_.Add(filter, new LayerFilterProxy(this, filter));

      return (LayerFilterProxy)filterProxyMap_[filter];
    }

    /// <summary>
    /// Moves the proxy to a new filter key; newVal must not be mapped yet, since
    /// HybridDictionary.Add rejects a duplicate key.
    /// </summary>
    internal void ReplaceFilterForProxy(LayerFilter oldVal, LayerFilter newVal)
    {
      LayerFilterProxy proxy = MapFilterToProxy(oldVal);
      filterProxyMap_.Remove(oldVal);
      filterProxyMap_.Add(newVal, proxy);
    }

    /// <summary>
    /// Linear search by ObjectId; returns null when no loaded record matches.
    /// </summary>
    internal LayerRecord MapLayerIdToLayerRecord(ObjectId id)
    {
      for (int i = 0; i < allLayers_.Count; ++i)
      {
        if (((LayerRecord)allLayers_[i]).RealLayer.ObjectId == id)
          return (LayerRecord)allLayers_[i];
      }

      return null;
    }

    internal void RemoveFilterFromMap(LayerFilter filter, bool recurse)
    {
      // Proxies are no longer children of filters, so the dtor no longer calls this method.
      // rootFilter_ and currentFilter_ are not reset on dtor, so we do it manually here
      // (so currentFilter_ does not keep an already-disposed reference).

      if (rootFilter_ != null && RootFilter == filter)
        rootFilter_ = null;

      // The CurrentFilter getter dereferences currentFilter_, so the null check must come first.
      if (currentFilter_ != null && CurrentFilter == filter)
        currentFilter_ = null;

      if (filterProxyMap_.Contains(filter))
        filterProxyMap_.Remove(filter);

      // Removes the whole subtree of filters from the map, depth first.
      if (recurse)
      {
        foreach (LayerFilter child in filter.NestedFilters)
        {
          RemoveFilterFromMap(child, true);
        }
      }
    }

    /// <summary>
    /// Walks the tree of UI nodes rather than the filter tree; each node's Tag must be a
    /// LayerFilterProxy, and filter removal is non-recursive because the child nodes are visited
    /// here.
    /// </summary>
    internal void RemoveNodeFromMap(TreeNode node)
    {
      LayerFilterProxy proxy = (LayerFilterProxy)node.Tag;
      RemoveFilterFromMap(proxy.RealFilter, false);

      foreach (TreeNode childNode in node.Nodes)
      {
        RemoveNodeFromMap(childNode);
      }

      currentView_.RemoveFilterProxy(proxy);
      // Detaches proxy and node from each other in both directions.
      proxy.TreeNode = null; // UI does not know right now
      node.Tag = null;
    }

    /// <summary>
    /// Releases the open transaction without committing it, then disposes the root filter, viewport
    /// proxy and view, and clears Current.
    /// </summary>
    void IDisposable.Dispose()
    {
      if (transaction_ != null)
      {
        transaction_.Dispose();
        transaction_ = null;
      }

      if (rootFilter_ != null)
      {
        rootFilter_.RealFilter.Dispose();
        rootFilter_ = null;
        currentFilter_ = null;
      }

      if (viewportProxy_ != null)
      {
        viewportProxy_.Dispose();
        viewportProxy_ = null;
      }

      if (currentView_ != null)
      {
        currentView_.Clear();
        currentView_ = null;
      }

      allLayers_ = null;
      current_ = null;
    }

    /// <summary>
    /// CurrentFilter and RootFilter dereference their proxies, so both must be set while a
    /// transaction is open.
    /// </summary>
    internal void Commit(bool reacquire)
    {
      if (transaction_ != null)
      {
        currentDb_.LayerFilters = new LayerFilterTree(
          RootFilter,
          CurrentFilter
        );

        ArrayList modifiedObjs = new ArrayList();
        foreach (LayerRecord record in allLayers_)
        {
          if (record.RealLayer.IsModified)
            modifiedObjs.Add(record.RealLayer.ObjectId);
        }

        // RegenLayers runs only when at least one layer record changed.
        if (modifiedObjs.Count > 0)
          LayerUtilities.RegenLayers((ObjectId[])modifiedObjs.ToArray(typeof(ObjectId)), regenPending_, regenRequired_);

        SavePersistentProperties();
        // Once transaction_ is null, later calls skip straight to the optional reacquire.
        transaction_.Commit();
        transaction_ = null;
      }

      // Starts a new transaction and reloads the layers while keeping the filter proxies, as
      // Initialize does when reacquiring.
      if (reacquire)
        Initialize(currentDb_, reacquire);
    }

    internal bool InvertFilter
    {
      get
      {
        return invertFilter_;
      }
      // Setting the value refreshes the view at once; the other option setters below only store
      // their value.
      set
      {
        invertFilter_ = value;
        // Notify all callers:
        currentView_.SetCurrentView(CurrentFilterProxy,
                                    DisplayFiltersInLayerList, InvertFilter);
      }
    }
    internal bool ApplyToToolbar
    {
      get
      {
        return applyToToolbar_;
      }
      set
      {
        applyToToolbar_ = value;
      }
    }

    internal bool DisplayFiltersInLayerList
    {
      get
      {
        return displayFiltersInLayerList_;
      }
      set
      {
        displayFiltersInLayerList_ = value;
      }
    }

    internal bool ShowLayerUsage
    {
      get
      {
        return showLayerUsage_;
      }
      set
      {
        showLayerUsage_ = value;
      }
    }

    internal ViewportProxy CurrentViewport
    {
      get
      {
        return viewportProxy_;
      }
    }

    internal LayerView CurrentView
    {
      get
      {
        return currentView_;
      }
    }

    internal ArrayList AllLayers
    {
      get
      {
        return allLayers_;
      }
    }

    public Database CurrentDatabase
    {
      get
      {
        return currentDb_;
      }
    }

    /// <summary>
    /// Created on first use and reused afterwards.
    /// </summary>
    internal LinetypeCache LinetypeCache
    {
      get
      {
        if (linetypeCache_ == null)
          linetypeCache_ = new LinetypeCache();
        return linetypeCache_;
      }
    }

    internal event CurrentItemChangedHandler CurrentLayerChanged;

    internal class CurrentItemChangedEventArgs : EventArgs
    {
      object oldValue_;
      object newValue_;

      public CurrentItemChangedEventArgs(object oldValue, object newValue)
      {
        oldValue_ = oldValue;
        newValue_ = newValue;
      }

      public object OldValue
      {
        get
        {
          return oldValue_;
        }
      }

      public object NewValue
      {
        get
        {
          return newValue_;
        }
      }
    }

    internal delegate void CurrentItemChangedHandler(object sender, CurrentItemChangedEventArgs e);

    /// <summary>
    /// Setting a different record writes its id to CLAYER and then raises CurrentLayerChanged with
    /// the old and new record; a null value throws when it reaches RealLayer.
    /// </summary>
    internal LayerRecord CurrentLayer
    {
      get
      {
        return currentLayer_;
      }
      set
      {
        if (currentLayer_ != value)
        {
          LayerRecord old = currentLayer_;
          currentLayer_ = value;
          currentDb_.Clayer = currentLayer_.RealLayer.ObjectId;

          if (CurrentLayerChanged != null)
            CurrentLayerChanged(this, new CurrentItemChangedEventArgs(old, value));
        }
      }
    }

    /// <summary>
    /// Case-insensitive match; the first matching record in list order wins.
    /// </summary>
    internal LayerRecord FindLayer(string name)
    {
      foreach (LayerRecord lr in allLayers_)
        if (string.Compare((string)lr.Name, name, true) == 0)
          return lr;
      return null;
    }

    /// <summary>
    /// Probes the localized prefix plus nextUniqueLayer_ until no layer has that name; with prefix
    /// P and layers P1 and P2, it returns P3 and leaves the counter at 3, so a second call before
    /// P3 is added returns P3 again.
    /// </summary>
    public string GetNextUniqueLayerName()
    {
      string layerName;
      while (FindLayer(layerName = string.Format(
                LocalResources.GetString("Layer") + nextUniqueLayer_.ToString()
              )
             ) != null)
      {
        nextUniqueLayer_++;
      }

      return layerName;
    }

    /// <summary>
    /// Same probing as for layers, using seed and searching the whole filter tree from the root.
    /// </summary>
    public string GetNextUniqueFilterName(string seed)
    {
      string layerFilterName;
      while (FindFilter(layerFilterName = string.Format(
              seed + nextUniqueFilter_.ToString()
              )
             ) != null)
      {
        nextUniqueFilter_++;
      }

      return layerFilterName;
    }

    /// <summary>
    /// A null prototype means the current layer; the new record is added to the table and view
    /// before the prototype's properties are copied onto it.
    /// </summary>
    internal int AddNewLayer(LayerRecord proto)
    {
      if (proto == null)
        proto = CurrentLayer;

      LayerTableRecord ltr = new LayerTableRecord();
      LayerRecord lr = new LayerRecord(ltr);
      try
      {
        ltr.Name = GetNextUniqueLayerName();

        int index = _AddLayer(lr);

        LayerTableRecord protoLtr = proto.RealLayer;
        ltr.IsFrozen = protoLtr.IsFrozen;
        ltr.IsLocked = protoLtr.IsLocked;
        ltr.IsOff    = protoLtr.IsOff;
        ltr.Color    = protoLtr.Color;
        // The plot style name is copied only when PlotStyleMode is false.
        if(!currentDb_.PlotStyleMode)
          ltr.PlotStyleNameId = protoLtr.PlotStyleNameId;
        ltr.LinetypeObjectId = protoLtr.LinetypeObjectId;
        ltr.LineWeight = protoLtr.LineWeight;
        ltr.Description = protoLtr.Description;
        ltr.IsPlottable = protoLtr.IsPlottable;
        ltr.ViewportVisibilityDefault = protoLtr.ViewportVisibilityDefault;
        lr.ViewportVisibilityCurrent = proto.ViewportVisibilityCurrent;

        // If we don't show layer usage, mark the new layer as used:

        if (!ShowLayerUsage)
          LayerUtilities.SetLayerUsed(ltr);

        // Ownership now belongs to the database, so the finally block must not dispose it; it
        // disposes the record only when an exception left this line unreached.
        ltr = null;
        return index;
      }
      finally
      {
        if (ltr != null)
          ltr.Dispose();
      }
    }

    internal int _AddLayer(LayerRecord lr)
    {
      using (TransactionManager tm = currentDb_.TransactionManager)
      {
        // The table may still be open for read from ReloadLayers; asking for it again for write
        // within the transaction lets Add succeed.
        if (!layerTable_.IsWriteEnabled) // this happens
          tm.GetObject(layerTable_.ObjectId, OpenMode.ForWrite, false);

        layerTable_.Add(lr.RealLayer);
        // Registers the new record with the transaction so it is committed or dropped with it.
        tm.AddNewlyCreatedDBObject(lr.RealLayer, true);

        return _AddExistingLayer(lr);
      }
    }

    internal int _AddExistingLayer(LayerRecord lr)
    {
      allLayers_.Add(lr);

      // Under an inverted filter the layer is added against the root proxy, otherwise against the
      // current one; the view's returned index is passed back to the caller.
      return currentView_.AddLayer(InvertFilter ? rootFilter_ : currentFilter_, lr, true);
    }

    public void AddLayer(LayerTableRecord newLayer)
    {
      _AddLayer(new LayerRecord(newLayer));
    }

    /// <summary>
    /// Wraps a record that is already in the database, so it is opened for read and not added to
    /// the table again.
    /// </summary>
    public void AddExistingLayer(ObjectId id)
    {
      using (TransactionManager tm = currentDb_.TransactionManager)
      {
        LayerTableRecord ltr = (LayerTableRecord)tm.GetObject(id, OpenMode.ForRead, false);
        _AddExistingLayer(new LayerRecord(ltr));
      }
    }

    internal LayerFilterProxy RootFilterProxy
    {
      get
      {
        return rootFilter_;
      }
    }

    /// <summary>
    /// Throws while no root proxy exists, for example after the root was removed.
    /// </summary>
    public LayerFilter RootFilter
    {
      get
      {
        return rootFilter_.RealFilter;
      }
    }

    internal event CurrentFilterChangedEventHandler CurrentFilterChanged;
    internal class CurrentFilterChangedEventArgs : EventArgs
    {
      LayerFilterProxy    current_;

      public CurrentFilterChangedEventArgs(LayerFilterProxy current)
      {
        current_ = current;
      }

      public LayerFilterProxy Current
      {
        get
        {
          return current_;
        }
      }
    }
    internal delegate void CurrentFilterChangedEventHandler(object sender, CurrentFilterChangedEventArgs e);

    internal LayerFilterProxy CurrentFilterProxy
    {
      get
      {
        return currentFilter_;
      }
      set
      {
        // The view is updated while currentFilter_ still holds the old proxy; the field and the
        // event follow.
        if (currentFilter_ != value)
        {
          currentView_.SetCurrentView(value, DisplayFiltersInLayerList, InvertFilter);

          currentFilter_ = value;

          if (CurrentFilterChanged != null)
            CurrentFilterChanged(this, new CurrentFilterChangedEventArgs(currentFilter_));
        }
      }
    }

    public LayerFilter CurrentFilter
    {
      get
      {
        return currentFilter_.RealFilter;
      }
    }

    internal event AddFilterEventHandler FilterAdded;
    internal class FilterOperationEventArgs : EventArgs
    {
      LayerFilterProxy parent_;
      LayerFilterProxy child_;

      public FilterOperationEventArgs(LayerFilterProxy parent, LayerFilterProxy child)
      {
        parent_ = parent;
        child_ = child;
      }

      public LayerFilterProxy Parent
      {
        get
        {
          return parent_;
        }
      }

      public LayerFilterProxy Child
      {
        get
        {
          return child_;
        }
      }
    }
    internal delegate void AddFilterEventHandler(object sender, FilterOperationEventArgs e);

    /// <summary>
    /// A null parent means the root; with no root yet, the child becomes the root and is not nested
    /// anywhere.
    /// </summary>
    internal void AddFilterProxy(LayerFilterProxy parent, LayerFilterProxy child)
    {
      if (parent == null)
        parent = rootFilter_;

      if (parent != null)
      {
        parent.RealFilter.NestedFilters.Add(child.RealFilter);
      }

      AddExistingFilterProxy(parent, child, true);
    }

    /// <summary>
    /// Adds a proxy whose filter is already nested: the event fires first, then the child is made
    /// current or only added to the view.
    /// </summary>
    internal void AddExistingFilterProxy(LayerFilterProxy parent, LayerFilterProxy child, bool bSetChildCurrent)
    {
      if (parent == null)
        rootFilter_ = child;

      if (FilterAdded != null)
        FilterAdded(this, new FilterOperationEventArgs(parent, child));

      if (bSetChildCurrent)
        CurrentFilterProxy = child;
      else
        CurrentView.AddFilterProxy(child);
    }

    public void AddFilter(LayerFilter filter)
    {
      AddFilterProxy(CurrentFilterProxy, MapFilterToProxy(filter));
    }

    public void RemoveCurrentFilter()
    {
      RemoveFilterProxy(CurrentFilterProxy);
    }

    internal event RemoveFilterEventHandler FilterRemoved;
    internal delegate void RemoveFilterEventHandler(object sender, FilterOperationEventArgs e);

    /// <summary>
    /// The root has no parent, so removing it clears rootFilter_ without touching the view;
    /// otherwise the filter leaves its parent and the view.
    /// </summary>
    internal void RemoveFilterProxy(LayerFilterProxy filter)
    {
      LayerFilterProxy parent = MapFilterToProxy(filter.RealFilter.Parent);
      if (parent != null)
      {
        parent.RealFilter.NestedFilters.Remove(filter.RealFilter);

        currentView_.RemoveFilterProxy(filter);
      }
      else
      {
        rootFilter_ = null;
      }

      if (FilterRemoved != null)
        FilterRemoved(this, new FilterOperationEventArgs(parent, filter));

      // Clears the filter and all its descendants from the map and also nulls currentFilter_ when
      // the removed filter was current.
      RemoveFilterFromMap(filter.RealFilter, true);
      filter.RealFilter.Dispose();

      // In that case currentFilter_ is already null, so this assignment differs, refreshes the
      // view and raises CurrentFilterChanged; after removing the root, parent and current filter
      // become null.
      CurrentFilterProxy = parent;
    }

    /// <summary>
    /// Depth-first, case-insensitive search that checks a filter before its children, so the root
    /// itself can match.
    /// </summary>
    private LayerFilter FindFilterWorker(string name, LayerFilter parent)
    {
      if (string.Compare(parent.Name, name, true) == 0)
        return parent;

      LayerFilter lf;
      foreach (LayerFilter child in parent.NestedFilters)
      {
        if((lf = FindFilterWorker(name, child)) != null)
          return lf;
      }

      return null;
    }

    internal LayerFilterProxy FindFilter(string name)
    {
      LayerFilter lf = FindFilterWorker(name, RootFilter);
      if (lf != null)
        return MapFilterToProxy(lf);

      return null;
    }

    /// <summary>
    /// Warning box owned by the active form, captioned with the host product name.
    /// </summary>
    public static void ShowMessage(String message)
    {
      MessageBox.Show(Form.ActiveForm, message, HostApplicationServices.Current.Product, MessageBoxButtons.OK, MessageBoxIcon.Warning);
    }

    public static DialogResult ShowMessage(String message, MessageBoxButtons buttons)
    {
      return MessageBox.Show(Form.ActiveForm, message, HostApplicationServices.Current.Product, buttons, MessageBoxIcon.Warning);
    }

    /// <summary>
    /// Exception types already shown; each type is shown once until ClearErrors runs.
    /// </summary>
    private static ArrayList reportedErrorTypes_ = new ArrayList();
    internal static void ClearErrors()
    {
      reportedErrorTypes_.Clear();
    }

    internal static void ReportError(InvalidPropertyValueException e)
    {
      // Exceptions not meant for the UI return early and are not recorded.
      if (!e.ReportOnUI)
        return;

      Type t = e.GetType();
      if (reportedErrorTypes_.Contains(t))
        return;

      reportedErrorTypes_.Add(t);
      LayerViewManager.ShowMessage(e.Message);
    }

    internal static PropertyDescriptorCollection CreateLayerProperties()
    {
      PropertyDescriptor[] list =
      {
              new IsUsedPropertyDescriptor(),
              new NamePropertyDescriptor(),
              new IsFrozenPropertyDescriptor(),
              new IsOnPropertyDescriptor(),
              new IsLockedPropertyDescriptor(),

              new ColorPropertyDescriptor(),
              new LinetypeNamePropertyDescriptor(),
              new LineWeightPropertyDescriptor(),
              new PlotStyleNamePropertyDescriptor(),
              new IsPlottablePropertyDescriptor(),
              new DescriptionPropertyDescriptor(),
              new ViewportVisibilityCurrentPropertyDescriptor(),
              new ViewportVisibilityDefaultPropertyDescriptor()
      };

      return new PropertyDescriptorCollection(list);
    }

    private ImageMapEntry GetMappedImage(IntPtr handle, int index)
    {
      for (int i = 0; i < imageMap_.Count; ++i)
      {
        ImageMapEntry entry = (ImageMapEntry)imageMap_[i];
        if (entry.handle == handle && entry.originalIndex == index)
          return entry;
      }

      return null;
    }

    /// <summary>
    /// Translates a filter's image indices from its native image list into imageList, copying each
    /// icon once; with a zero handle the raw indices are returned. The cache is per manager, so
    /// stored indices only fit when the same imageList is passed each time.
    /// </summary>
    internal void GetImages(LayerFilter filter, ImageList imageList, out int normal, out int selected)
    {
      LayerFilterDisplayImages images = filter.DisplayImages;
      normal = images.ImageIndex;
      selected = images.SelectedImageIndex;

      if (images.ImageListHandle == (IntPtr)0)
        return;

      for (int i = 0; i < 2; ++i)
      {
        int index;

        if (i == 0)
          index = images.ImageIndex;
        else
          index = images.SelectedImageIndex;

        ImageMapEntry entry = GetMappedImage(images.ImageListHandle, index);
        if (entry == null)
        {
          entry = new ImageMapEntry();
          entry.handle = images.ImageListHandle;
          entry.originalIndex = index;

          using (System.Drawing.Icon icon = Icon.FromHandle(ImageList_GetIcon(images.ImageListHandle, index, ILD_NORMAL)))
          {
            imageList.Images.Add(icon);
          }
          // Example: with 5 images present and indices 3 and 4, icons go to 5 and 6; a later call
          // with the same handle and index 3 returns 5 without copying again.
          entry.newIndex = imageList.Images.Count - 1;
          imageMap_.Add(entry);
        }
        index = entry.newIndex;

        if (i == 0)
          normal = index;
        else
          selected = index;
      }

    }

    public static event LayerDescriptionMissingHandler LayerDescriptionMissing;

    /// <summary>
    /// Returns null without handlers; otherwise the record is the sender and the last description
    /// set by any handler wins.
    /// </summary>
    internal static string GetAlternativeDescription(LayerRecord lr)
    {
      if (LayerDescriptionMissing == null)
        return null;

      LayerDescriptionMissingEventArgs e = new LayerDescriptionMissingEventArgs();
      LayerDescriptionMissing(lr.RealLayer, e);
      return e.desc_;
    }

    /// <summary>
    /// Usage is computed only when SHOWLAYERUSAGE is on; otherwise every layer is marked used.
    /// </summary>
    internal void GenerateLayerUsageData()
    {
      if(ShowLayerUsage)
        layerTable_.GenerateUsageData();
      else
        LayerUtilities.SetAllLayersUsed(layerTable_);
    }
  }

  // Event with additional layer description from 
  // a delegate that might not have an explicit EventArgs
  public class LayerDescriptionMissingEventArgs: EventArgs
  {
    /// <summary>
    /// Read back by GetAlternativeDescription after the event has been raised.
    /// </summary>
    internal string desc_;
    public void SetDescription(string description)
    {
      desc_= description;
    }
  }
}
