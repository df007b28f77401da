/*
 * Mirrors the frozen-layer list of the current paper-space viewport. Initialize acts only when
 * TileMode is off. It opens the editor's current viewport through the database's transaction
 * manager and copies the viewport's frozen layer ids. FreezeLayer and ThawLayer update that list
 * and push the change to the viewport. Until Initialize has run in paper space, the list is null:
 * these methods do nothing and IsLayerFrozen returns false.
 */
using System;
using System.Collections;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class ViewportProxy : System.IDisposable
	{
		private ArrayList frozenLayers_;
		private Autodesk.AutoCAD.DatabaseServices.Viewport realViewport_;
  
		public void FreezeLayer(Autodesk.AutoCAD.DatabaseServices.LayerTableRecord layer)
		{
			if (frozenLayers_ != null && !frozenLayers_.Contains(layer.ObjectId))
			{
				frozenLayers_.Add(layer.ObjectId);
				if (realViewport_ != null)
				{
					// The whole list is passed, so already frozen layers are frozen again along
					// with the new one.
					realViewport_.FreezeLayersInViewport(frozenLayers_.GetEnumerator());
				}
			}
		}

		public void ThawLayer(Autodesk.AutoCAD.DatabaseServices.LayerTableRecord layer)
		{
			if (frozenLayers_ != null && frozenLayers_.Contains(layer.ObjectId))
			{
				frozenLayers_.Remove(layer.ObjectId);
				if (realViewport_ != null)
				{
					ObjectId[] ids = new ObjectId[]{layer.ObjectId};
					// Only the removed layer is thawed.
					realViewport_.ThawLayersInViewport(ids.GetEnumerator());
				}
			}
		}

		public bool IsLayerFrozen(Autodesk.AutoCAD.DatabaseServices.LayerTableRecord layer)
		{
			return (frozenLayers_ != null && frozenLayers_.Contains(layer.ObjectId));
		}

		public void Initialize(Database db)
		{
			if (!db.TileMode)
			{
				if (frozenLayers_ == null)
				{
					frozenLayers_ = new ArrayList();
				}
				// Cleared so a repeated Initialize does not duplicate ids.
				frozenLayers_.Clear();
				{
					{
						{
							Autodesk.AutoCAD.DatabaseServices.TransactionManager tm = db.TransactionManager;
							// GetObject needs an active transaction. It opens the viewport for
							// write, skipping erased objects, even on a locked layer.
							realViewport_ = (Autodesk.AutoCAD.DatabaseServices.Viewport) tm.GetObject(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId, OpenMode.ForWrite,false, true);
							foreach (ObjectId id in realViewport_.GetFrozenLayers())
							{
								frozenLayers_.Add(id);
							}
						}
					}
				}
			}
		}


		public void Dispose()
		{
			if (realViewport_ != null)
			{
				// The list is emptied, but realViewport_ keeps its reference.
				frozenLayers_.Clear();
				realViewport_.Dispose();
			}
		}
	}
}
