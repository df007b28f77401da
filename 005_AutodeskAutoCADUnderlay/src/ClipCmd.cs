/*
 * Runs the clip option on one underlay reference: a keyword prompt picks ON, OFF, Delete or New,
 * and the underlay is opened for write in a transaction that is committed only when the chosen
 * change goes through. Every early return skips Commit, so the underlay is left unchanged. For
 * New, PickBoundary runs a small state machine over m_state and collects world points in m_points,
 * which Execute then converts to underlay coordinates for SetClipBoundary. PickBoundary resets
 * both fields first, so one instance can run more than once.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// Clips one underlay: turns its boundary on or off, deletes it, or takes a new rectangular or
	/// polygonal one picked point by point. The boundary is stored in the underlay's own
	/// coordinates, so it moves with the underlay.
	/// </summary>
	internal class ClipCmd
	{
		/// <summary>
		/// Moves from FirstPoint to Rectangle2nd or Polygon, and the loop ends at Done.
		/// </summary>
		private ClipJigState m_state = ClipJigState.FirstPoint;
		private List<Point3d> m_points = new List<Point3d>();

		public void Execute(ObjectId underlayRefId, string ext)
		{
			Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
			Database db = Application.DocumentManager.MdiActiveDocument.Database;

			PromptKeywordOptions opts = new PromptKeywordOptions(
				"\n" + String.Format(LocalResources.GetString("IDS_CLIP_OPTIONS"), ext), "ON OFF Delete New");
			opts.Keywords.Default = "New";
			PromptResult res = ed.GetKeywords(opts);
			// On a cancel no transaction has been started yet.
			if (res.Status != PromptStatus.OK)
				return;

			using (Transaction tr = db.TransactionManager.StartTransaction())
			{
				UnderlayReference underlay = (UnderlayReference)tr.GetObject(underlayRefId, OpenMode.ForWrite);
				switch (res.StringResult)
				{
					case "ON":
					case "OFF":
						// ON and OFF share this check, because a clip can only be switched when a
						// boundary is stored.
						if (underlay.GetClipBoundary().Length == 0)
						{
							ed.WriteMessage("\n" + LocalResources.GetString("IDS_CLIP_NOBOUNDARY"));
							return;
						}
						underlay.IsClipped = (res.StringResult == "ON");
						break;

					case "Delete":
						// A null boundary clears the stored one.
						underlay.SetClipBoundary(null);
						break;

					case "New":
						// If the user declines to replace the clip, the command ends and the old
						// clip stays.
						if (underlay.IsClipped && !ConfirmReplace(ed))
							return;
						if (!PickBoundary(ed))
							return;
						// Holds two opposite corners for a rectangle, or three or more points for
						// a polygon.
						Point2d[] boundary = new Point2d[m_points.Count];
						for (int i = 0; i < m_points.Count; i++)
							boundary[i] = underlay.WorldToUnderlay(m_points[i]);
						try
						{
							underlay.SetClipBoundary(boundary);
						}
						catch (Autodesk.AutoCAD.Runtime.Exception)
						{
							// The underlay refused the boundary; returning here skips Commit.
							ed.WriteMessage("\n" + LocalResources.GetString("IDS_CLIP_INVALIDBOUNDARY"));
							return;
						}
						break;
				}
				tr.Commit();
			}
		}

		private static bool ConfirmReplace(Editor ed)
		{
			PromptKeywordOptions opts = new PromptKeywordOptions(
				"\n" + LocalResources.GetString("IDS_CLIP_DELETEOLD"), "Yes No");
			opts.Keywords.Default = "Yes";
			PromptResult res = ed.GetKeywords(opts);
			return res.Status == PromptStatus.OK && res.StringResult == "Yes";
		}

		// Rectangle: the first corner and the opposite one. Polygon: three or more points, ended
		// with Enter. A cancel at any point leaves the underlay as it was.
		private bool PickBoundary(Editor ed)
		{
			PromptKeywordOptions typeOpts = new PromptKeywordOptions(
				"\n" + LocalResources.GetString("IDS_CLIP_BOUNDARYTYPE"), "Polygonal Rectangular");
			typeOpts.Keywords.Default = "Rectangular";
			PromptResult typeRes = ed.GetKeywords(typeOpts);
			if (typeRes.Status != PromptStatus.OK)
				return false;
			// Polygon also serves as the loop state after the first point, while Rectangle only
			// tags the shape.
			ClipJigState shape = (typeRes.StringResult == "Polygonal") ? ClipJigState.Polygon : ClipJigState.Rectangle;

			m_points.Clear();
			m_state = ClipJigState.FirstPoint;
			while (m_state != ClipJigState.Done)
			{
				PromptPointOptions pointOpts;
				switch (m_state)
				{
					case ClipJigState.FirstPoint:
						pointOpts = new PromptPointOptions("\n" + LocalResources.GetString(
							shape == ClipJigState.Rectangle ? "IDS_CLIP_FIRSTCORNER" : "IDS_CLIP_FIRSTPOINT"));
						break;
					case ClipJigState.Rectangle2nd:
						pointOpts = new PromptPointOptions("\n" + LocalResources.GetString("IDS_CLIP_OPPOSITECORNER"));
						break;
					default:
						pointOpts = new PromptPointOptions("\n" + LocalResources.GetString("IDS_CLIP_NEXTPOINT"));
						// Enter is accepted only from the fourth prompt on, so with two points
						// picked it is not taken and a polygon has at least three points.
						pointOpts.AllowNone = m_points.Count >= 3;
						break;
				}
				PromptPointResult pointRes = ed.GetPoint(pointOpts);
				if (pointRes.Status == PromptStatus.None)
				{
					m_state = ClipJigState.Done;
					// This break leaves the while loop at once; setting Done only records the
					// state.
					break;
				}
				if (pointRes.Status != PromptStatus.OK)
					return false;
				m_points.Add(pointRes.Value);

				// After the first point a rectangle waits for its opposite corner and a polygon
				// keeps asking; the second corner ends the loop, while Polygon lasts until Enter.
				if (m_state == ClipJigState.FirstPoint)
					m_state = (shape == ClipJigState.Rectangle) ? ClipJigState.Rectangle2nd : ClipJigState.Polygon;
				else if (m_state == ClipJigState.Rectangle2nd)
					m_state = ClipJigState.Done;
			}
			return true;
		}
	}
}
