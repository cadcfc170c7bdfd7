/*
 * Draws and maintains connector lines in model space that join a cluster of sign panels to a post,
 * where the post sits either in the host drawing or inside an attached xref. Two commands find the
 * panel and the post, by plain selection or by a hover-and-pick jig over nested xref blocks, and
 * pass them to AddConnector. AddConnector may first erase old connectors, then ConnectPanelPost
 * creates the line and tags it. GetConnectLine computes the geometry by clipping the segment
 * between the two bounding-box centers at each box's edges. Each connector line carries a
 * Connector xrecord of hex handles: the xref, the post, then a null and a handle for each panel.
 * The lookup, removal and move methods parse that xrecord back, while panels and host-drawing
 * posts get a Connector xrecord holding the line's handle.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Windows;
using System.Windows.Input;
using System.Drawing;

using Common;
using BelneVel;
using BelneVel.Forms;

//*****************************************************
// Program connects the cluster panels to the sign post
//*****************************************************

namespace BelneVel
{
  public static class Connector
  {
    /// <summary>
    /// Command that connects the whole assembly of a picked panel to a picked post in the host
    /// drawing. AUTOSNAP is read before anything else so the finally block can restore the user's
    /// value even when a prompt or the connection fails. An early return on a bad pick disposes the
    /// outer transaction without committing it.
    /// </summary>
    [CommandMethod("FDOTCONNECTPANELPOST")]
    public static void CreatePanelPostConnector()
    {
      int autoSnap = int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("AUTOSNAP").ToString());

      try
      {
        // The outer transaction wraps selection and connection, while the helpers open their own
        // open-close transactions for the actual reads and writes.
        using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
        {   //'start transaction
          Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", 0);
          // Focus moves to the drawing view so the selection prompts take their input there.
          Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
          ObjectId panelId = SelectPanel();
          if (panelId.IsNull)
          {
            PeltelinSigns.DisplayMessage("Not a valid panel", false);
            return;
          }
          ObjectId postId = SelectPostl();
          if (postId.IsNull)
          {
            PeltelinSigns.DisplayMessage("Not a valid post", false);
            return;
          }
          // Only the panel's assembly name is passed on, and AddConnector gathers every panel of
          // that assembly, so the connector serves the whole cluster rather than the one picked
          // panel.
          string assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(panelId);
          AddConnector(assemblyName, postId);
          tr.Commit();
          Active.Editor.Regen();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - CreatePanelPostConnector: " + ex.Message);
      }
      finally
      {
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", autoSnap);
      }
    }
    /// <summary>
    /// Returns the connector lines in model space whose Connector xrecord names panelId as its
    /// first panel. Handles are stored as hex text and parsed back in base 16, and a handle that no
    /// longer resolves leaves entity as Null, which never matches. On an exception the error is
    /// logged and the ids found so far are returned.
    /// </summary>
    public static List<ObjectId> GetPanelConnectorIds(ObjectId panelId)
    {
      var ids = new List<ObjectId>();
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
          BlockTable blockTable = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
          BlockTableRecord blockTableRecord = (BlockTableRecord)tr.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForRead);
          foreach (ObjectId entId in blockTableRecord)
          {
            if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased) continue;
            // Comparing the DXF class name avoids opening every entity, and erased or invalid ids
            // were skipped just before, so only live LINE entities are examined as connectors.
            if (entId.ObjectClass.DxfName != "LINE") continue;
            var line = (Line)tr.GetObject(entId, OpenMode.ForRead);
            var extId = line.ExtensionDictionary;
            if (extId.IsNull) continue;
            var dbDict = (DBDictionary)tr.GetObject(extId, OpenMode.ForRead);
            if (!dbDict.Contains("Connector")) continue;
            var xrec = (Xrecord)tr.GetObject(dbDict.GetAt("Connector"), OpenMode.ForRead);
            var values = xrec.Data.AsArray();
            // values[3] holds the first panel's handle in the layout written by
            // AddConnectorXrecord, so a connector tagged with several panels is matched only
            // through that first one.
            var handle = new Handle(Convert.ToInt64(values[3].Value.ToString(), 16));
            var entity = ObjectId.Null;
            Active.Database.TryGetObjectId(handle, out entity);
            if (panelId == entity) ids.Add(entId);
          }
          // Nothing was changed, so this read-only transaction is aborted rather than committed.
          tr.Abort();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - GetPanelConnectorIds: " + ex.Message);
      }
      return ids;
    }
    /// <summary>
    /// Returns true when some connector line in model space has postId as its post and panelId as
    /// its first panel. When values[0] is blank the post is resolved from values[1] directly;
    /// otherwise it is resolved through GetXrefChildId with the xref handle, so the comparison uses
    /// the same kind of id the connector was built from. Returns false when nothing matches or when
    /// an exception is logged.
    /// </summary>
    public static bool PanelConnectedToPost(ObjectId panelId, ObjectId postId)
    {
      //'returns: true is panel is already conntected to post
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
          BlockTable blockTable = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
          BlockTableRecord blockTableRecord = (BlockTableRecord)tr.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForRead);
          foreach (ObjectId entId in blockTableRecord)
          {
            if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased) continue;
            if (entId.ObjectClass.DxfName != "LINE") continue;
            var line = (Line)tr.GetObject(entId, OpenMode.ForRead);
            var extId = line.ExtensionDictionary;
            if (extId.IsNull) continue;
            var dbDict = (DBDictionary)tr.GetObject(extId, OpenMode.ForRead);
            if (!dbDict.Contains("Connector")) continue;
            var xrec = (Xrecord)tr.GetObject(dbDict.GetAt("Connector"), OpenMode.ForRead);
            var values = xrec.Data.AsArray();
            var handle = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));
            var entity = ObjectId.Null;
            // A blank values[0] marks a host-drawing post, because AddConnectorXrecord writes a
            // null handle there when no xref is given.
            if (string.IsNullOrWhiteSpace(values[0].Value.ToString())) Active.Database.TryGetObjectId(handle, out entity);
            else
            {
              var xrefHandle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
              entity = PeltelinSigns.GetXrefChildId(xrefHandle, handle);
            }
            // Lines tied to other posts are skipped before the panel handle is parsed.
            if (postId != entity) continue;
            handle = new Handle(Convert.ToInt64(values[3].Value.ToString(), 16));
            entity = ObjectId.Null;
            Active.Database.TryGetObjectId(handle, out entity);
            if (panelId == entity) return true;
          }
          tr.Abort();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - PanelConnectedToPost: " + ex.Message);
      }
      return false;
    }
    /// <summary>
    /// Prompts for a single pick and returns the first selected object that carries a Panel
    /// xrecord. It returns Null when the prompt is cancelled or nothing qualifies, and the caller
    /// reports Null as an invalid panel.
    /// </summary>
    private static ObjectId SelectPanel()
    {
      var opt = new PromptSelectionOptions();
      opt.MessageForAdding = "\nSelect the sign panel:";
      opt.SingleOnly = true;
      PromptSelectionResult PromptSelectionResult = Active.Editor.GetSelection(opt);
      if (PromptSelectionResult.Status != PromptStatus.OK) return ObjectId.Null;
      foreach (SelectedObject s in PromptSelectionResult.Value)
      {
        if (PeltelinSigns.ContainsXrecord(s.ObjectId, "Panel")) return s.ObjectId;
      }
      return ObjectId.Null;
    }
    /// <summary>
    /// Follows the same pattern as SelectPanel, but the picked object must carry a Post xrecord.
    /// </summary>
    private static ObjectId SelectPostl()
    {
      var opt = new PromptSelectionOptions();
      opt.MessageForAdding = "\nSelect the post:";
      opt.SingleOnly = true;
      PromptSelectionResult PromptSelectionResult = Active.Editor.GetSelection(opt);
      if (PromptSelectionResult.Status != PromptStatus.OK) return ObjectId.Null;
      foreach (SelectedObject s in PromptSelectionResult.Value)
      {
        if (PeltelinSigns.ContainsXrecord(s.ObjectId, "Post")) return s.ObjectId;
      }
      return ObjectId.Null;
    }
    /// <summary>
    /// Creates the connector line and then tags it and the connected objects. This order is needed
    /// because the xrecords store the new line's handle. A Null postXrefId means the post lies in
    /// the host drawing.
    /// </summary>
    internal static void ConnectPanelPost(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId)
    {
      try
      {
        var connectorId = CreateConnectLine(panelIds, postId, postXrefId);
        AddConnectorXrecord(panelIds, postId, postXrefId, connectorId);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - ConnectPanelPost: " + ex.Message);
      }
    }
    /// <summary>
    /// Computes the connector's two endpoints, both on the segment joining the two box centers: the
    /// first on the edge of the panel cluster's bounding box, the second on the edge of the post's
    /// bounding box. Returns null when the post or every panel lacks bounds, or on error, so
    /// callers must test for null. Example: a panel box from (0,0) to (10,4) has center (5,2), and
    /// a post box from (20,-10) to (22,10) has center (21,0). The segment crosses x=10 at y=1.375
    /// and x=20 at y=0.125, giving the ends (10,1.375) and (20,0.125).
    /// </summary>
    internal static List<Point3d> GetConnectLine(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId)
    {
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
                //'if post is complete outside visible area then exit, no connector needed
          var postEnt = (Entity)tr.GetObject(postId, OpenMode.ForRead);
          if (!postEnt.Bounds.HasValue)
          {
            tr.Commit();
            return null;
          }
          var panelEnts = new List<Entity>();
          foreach (var entId in panelIds) panelEnts.Add((Entity)tr.GetObject(entId, OpenMode.ForRead));
          //'***************************************
          //'calc panel cluster max and min extents
          var ext = new Extents3d();
          // hasExt tells whether ext has been seeded, so the first panel with bounds replaces the
          // empty Extents3d instead of being merged into it, and the union starts from a real
          // panel box.
          bool hasExt = false;
          var panelExtents = new Extents3d();
          var panelEdgesPanel = new List<Line>();
          var panelEdgesPost = new List<Line>();
          // Each pass adds the four edges of the union built so far, so panelEdgesPanel holds
          // nested boxes that grow toward the final cluster box, and each earlier box lies inside
          // the final one.
          for (int i = 0; i < panelEnts.Count; i++)
          {
            if (!panelEnts[i].Bounds.HasValue) continue;
            if (hasExt) ext.AddExtents(panelEnts[i].GeometricExtents);
            else ext = panelEnts[i].GeometricExtents;
            hasExt = true;
            panelExtents = ext;
            // Edges are flattened to Z = 0, so each box is treated as a plan-view rectangle.
            Point3d pt1 = new Point3d(panelExtents.MinPoint.X, panelExtents.MinPoint.Y, 0.0);
            Point3d pt2 = new Point3d(panelExtents.MaxPoint.X, panelExtents.MinPoint.Y, 0.0);
            Point3d pt3 = new Point3d(panelExtents.MinPoint.X, panelExtents.MaxPoint.Y, 0.0);
            Point3d pt4 = new Point3d(panelExtents.MaxPoint.X, panelExtents.MaxPoint.Y, 0.0);
            panelEdgesPanel.Add(new Line(pt1, pt2));
            panelEdgesPanel.Add(new Line(pt1, pt3));
            panelEdgesPanel.Add(new Line(pt3, pt4));
            panelEdgesPanel.Add(new Line(pt2, pt4));
          }
          // No panel with bounds, or inverted extents, means no usable panel box was built, so no connector is drawn.
          if (!hasExt || panelExtents.MaxPoint.X < panelExtents.MinPoint.X)
          {
            tr.Commit();
            return null;
          }
          //'***************************************
          //'calc post max and min extents
          Extents3d postExtents = postEnt.GeometricExtents;
          postExtents.AddExtents(postEnt.GeometricExtents);
          //'***************************************
          //'if post is in Xref then transform edges
          if (!postXrefId.IsNull && postXrefId.IsValid && !postXrefId.IsErased && !postXrefId.IsEffectivelyErased)
          {
            var xref = (Entity)tr.GetObject(postXrefId, OpenMode.ForRead);
            postExtents.TransformBy(xref.CompoundObjectTransform);
          }
          //'*************************************************
          //'make connector line from post edge to panel edge
          //'*************************************************
          Point3d pt = new Point3d(postExtents.MinPoint.X, postExtents.MinPoint.Y, 0.0);
          Point3d pt2part = new Point3d(postExtents.MaxPoint.X, postExtents.MinPoint.Y, 0.0);
          Point3d pt3part = new Point3d(postExtents.MinPoint.X, postExtents.MaxPoint.Y, 0.0);
          Point3d pt4part = new Point3d(postExtents.MaxPoint.X, postExtents.MaxPoint.Y, 0.0);
          panelEdgesPost.Add(new Line(pt, pt2part));
          panelEdgesPost.Add(new Line(pt, pt3part));
          panelEdgesPost.Add(new Line(pt3part, pt4part));
          panelEdgesPost.Add(new Line(pt2part, pt4part));
          //'***************************************
          //'cacl middle x,y point of posts for
          //'make middle of post to panel edge
          LineSegment3d seg = new LineSegment3d(panelExtents.MinPoint, panelExtents.MaxPoint);
          Point3d panelMiddlePoint = seg.MidPoint;
          seg = new LineSegment3d(postExtents.MinPoint, postExtents.MaxPoint);
          Point3d postMiddlePoint = seg.MidPoint;
          // postLine runs from the panel center to the post center, and its crossings with the box
          // edges become the connector ends.
          var postLine = new Line(panelMiddlePoint, postMiddlePoint);
          //'****************************************************************
          Point3d closestPoint = new Point3d(panelMiddlePoint.X, panelMiddlePoint.Y, panelMiddlePoint.Z);
          Point3dCollection points = new Point3dCollection();
          foreach (Line line in panelEdgesPanel)
          {
            // Crossings from all edges accumulate in points, and rechecking earlier ones against
            // the running closest point does not change the choice.
            postLine.IntersectWith(line, Intersect.OnBothOperands, points, IntPtr.Zero, IntPtr.Zero);
            foreach (Point3d p in points)
            {
              // Keeping the crossing nearest the post center picks the point where the segment
              // leaves the outermost, final panel box.
              if (p.DistanceTo(postMiddlePoint) < closestPoint.DistanceTo(postMiddlePoint)) closestPoint = p;
            }
          }
          //'****************************************************************
          Point3d closestPoint2 = new Point3d(postMiddlePoint.X, postMiddlePoint.Y, postMiddlePoint.Z);
          points = new Point3dCollection();
          foreach (Line line in panelEdgesPost)
          {
            points.Clear();
            postLine.IntersectWith(line, Intersect.OnBothOperands, points, IntPtr.Zero, IntPtr.Zero);
            foreach (Point3d p in points)
            {
              if (p.DistanceTo(panelMiddlePoint) < closestPoint2.DistanceTo(panelMiddlePoint)) closestPoint2 = p;
            }
          }
          var ret = new List<Point3d>();
          ret.Add(closestPoint);
          ret.Add(closestPoint2);
          tr.Commit();
          return ret;
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - GetConnectLine: " + ex.Message);
      }
      return null;
    }
    /// <summary>
    /// Writes the handle links. Every panel gets a Connector xrecord holding the line's handle, and
    /// so does the post when it lies in the host drawing. The line itself gets the xref handle (or
    /// null), the post handle, then a null and a handle for each panel. For two panels the layout
    /// is [xref, post, null, panel1, null, panel2], which GetConnectorEnds reads back in pairs from
    /// index 2.
    /// </summary>
    internal static void AddConnectorXrecord(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId, ObjectId connectorId)
    {
      try
      {
        var buffer = new ResultBuffer();
        // One buffer is shared by all the panel xrecords, since each holds the same single handle.
        buffer.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(connectorId)));
        for (int i = 0; i < panelIds.Count; i++)
        PeltelinSigns.AddXrecord(panelIds[i], "Connector", buffer);
        // A post inside an xref gets no back-link, so only the connector's own xrecord records it,
        // through the xref handle and the post's handle.
        if (postXrefId.IsNull)
        { 
              buffer = new ResultBuffer();
              buffer.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(connectorId)));
              PeltelinSigns.AddXrecord(postId, "Connector", buffer);
        }
        //'save which entity to be connected to
        buffer = new ResultBuffer();
        // The readers treat a blank values[0] as a host-drawing post and a filled one as an xref
        // handle.
        if (postXrefId.IsNull) buffer.Add(new TypedValue((int)DxfCode.Handle, null));
        else buffer.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(postXrefId)));
        buffer.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(postId)));
        for (int i = 0; i < panelIds.Count; i++)
        {
                // The null slot before each panel handle keeps the pairs aligned with the stride
                // of 2 used when reading.
                buffer.Add(new TypedValue((int)DxfCode.Handle, null));
                buffer.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(panelIds[i])));
        }
        PeltelinSigns.AddXrecord(connectorId, "Connector", buffer);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - AddConnectorXrecord: " + ex.Message);
      }
    }
    /// <summary>
    /// Recomputes a connector's ends from its stored links and moves the existing line there. If
    /// the ends cannot be computed, GetConnectLine returns null, indexing it throws, and the
    /// exception is logged, so the line stays where it was.
    /// </summary>
    internal static void MoveConnector(ObjectId connectorId)
    {
      try
      {
        //'********************
        //'read xrecord
        var panelIds = new List<ObjectId>();
        var postId = ObjectId.Null;
        var postXrefId = ObjectId.Null;
        // GetConnectorEnds fills these three through ref, and they stay empty or Null when the
        // line has no Connector xrecord.
        GetConnectorEnds(ref panelIds, ref postId, ref postXrefId, connectorId);
        //'********************
        //'calc points
        var points = GetConnectLine(panelIds, postId, postXrefId);
        //'********************
        //'move connector
        MoveLine(connectorId, points[0], points[1]);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - MoveConnector: " + ex.Message);
      }
    }
    /// <summary>
    /// Reads a connector's xrecord back into the panel, post and xref ids, and leaves the arguments
    /// untouched when the line has no Connector xrecord. For an xref post, postXrefId and postId
    /// are set only if the xref handle still resolves to a live object; otherwise both stay Null.
    /// Panels whose handles no longer resolve to live objects are skipped, so panelIds can be
    /// shorter than the stored list.
    /// </summary>
    internal static void GetConnectorEnds(ref List<ObjectId> panelIds, ref ObjectId postId, ref ObjectId postXrefId, ObjectId connectorId)
    {
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
          var connector = (Line)tr.GetObject(connectorId, OpenMode.ForRead);
          var extId = connector.ExtensionDictionary;
          if (extId.IsNull)
          {
            tr.Commit();
            return;
          }
          var dbDict = (DBDictionary)tr.GetObject(extId, OpenMode.ForRead);
          if (!dbDict.Contains("Connector"))
          {
            tr.Commit();
            return;
          }
          var xrec = (Xrecord)tr.GetObject(dbDict.GetAt("Connector"), OpenMode.ForRead);
          var values = xrec.Data.AsArray();
          var handle = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));
          if (string.IsNullOrWhiteSpace(values[0].Value.ToString())) Active.Database.TryGetObjectId(handle, out postId);
          else
          {
                var xrefHandle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                var entity = ObjectId.Null;
                Active.Database.TryGetObjectId(xrefHandle, out entity);
                if (!entity.IsNull && entity.IsValid && !entity.IsErased && !entity.IsEffectivelyErased)
                {
                  postXrefId = entity;
                  postId = PeltelinSigns.GetXrefChildId(xrefHandle, handle);
                }
          }
          // Panels are stored in pairs starting at index 2, with the handle in the second slot, so
          // for [xref, post, null, p1, null, p2] the loop reads values[3] and then values[5].
          for (int i = 2; i < values.Length; i+=2)
          {
                var panelId = ObjectId.Null;
                handle = new Handle(Convert.ToInt64(values[i+1].Value.ToString(), 16));
                Active.Database.TryGetObjectId(handle, out panelId);
                if (panelId.IsNull || !panelId.IsValid || panelId.IsErased || panelId.IsEffectivelyErased) continue;
                panelIds.Add(panelId);
          }
          tr.Commit();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - GetConnectorEnds: " + ex.Message);
      }
    }
    /// <summary>
    /// Connects all panels of the assembly to a post in the host drawing unless any of them is
    /// already connected to it, and leaves existing connectors alone. GetAssemblyPanelIds supplies
    /// the panel list.
    /// </summary>
    private static void AddConnector(string assemblyName, ObjectId postId)
    {
      try
      {
        var panelIds = PeltelinSigns.GetAssemblyPanelIds(assemblyName);
        foreach (var panelId in panelIds)
        {
          // PanelConnectedToPost matches only a connector's first panel, so the check runs for
          // each panel of the cluster.
          if (PanelConnectedToPost(panelId, postId))
          {
            PeltelinSigns.DisplayMessage("Sign cluster already connected to selected post", false);
            return;
          }
        }
        ConnectPanelPost(panelIds, postId, ObjectId.Null);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - AddConnector: " + ex.Message);
      }
    }
    /// <summary>
    /// Rebuilds the connector between an assembly's panels and its own recorded post. Any connector
    /// that points to that post, or that has one of these panels as its first panel, is erased
    /// first, so repeated calls do not stack connectors. Nothing happens when the assembly has no
    /// panels or no post.
    /// </summary>
    internal static void AddConnector(string assemblyName)
    {
      try
      {
        var panelIds = PeltelinSigns.GetAssemblyPanelIds(assemblyName);
        var postId = PeltelinSigns.GetAssemblyPostId(assemblyName);
        if (panelIds.Count == 0 || postId.IsNull) return;
        RemoveConnectors(panelIds, postId);
        ConnectPanelPost(panelIds, postId, ObjectId.Null);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - AddConnector: " + ex.Message);
      }
    }
    /// <summary>
    /// Recomputes and moves every connector line in model space. Each failure is logged inside
    /// MoveConnector, so one broken connector does not stop the rest.
    /// </summary>
    public static void UpdateConnectors()
    {
      try
      {
        var connectorIds = GetConnectors();
        foreach (var connectorId in connectorIds) MoveConnector(connectorId);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - UpdateConnectors: " + ex.Message);
      }
    }
    /// <summary>
    /// Erases connector lines in model space that point to postId, or whose first panel is one of
    /// panelIds. Each line is reopened for write to erase it, and the continue after a post match
    /// keeps an already erased line from reaching the panel check.
    /// </summary>
    private static void RemoveConnectors(List<ObjectId> panelIds, ObjectId postId)
    {
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
          BlockTable blockTable = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
          BlockTableRecord blockTableRecord = (BlockTableRecord)tr.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForRead);
          foreach (ObjectId entId in blockTableRecord)
          {
            if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased) continue;
            if (entId.ObjectClass.DxfName != "LINE") continue;
            var line = (Line)tr.GetObject(entId, OpenMode.ForRead);
            var extId = line.ExtensionDictionary;
            if (extId.IsNull) continue;
            var dbDict = (DBDictionary)tr.GetObject(extId, OpenMode.ForRead);
            if (!dbDict.Contains("Connector")) continue;
            var xrec = (Xrecord)tr.GetObject(dbDict.GetAt("Connector"), OpenMode.ForRead);
            var values = xrec.Data.AsArray();
            var handle = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));
            var entity = ObjectId.Null;
            // The post is resolved the same way as in PanelConnectedToPost, directly or through
            // the xref handle.
            if (string.IsNullOrWhiteSpace(values[0].Value.ToString())) Active.Database.TryGetObjectId(handle, out entity);
            else
            {
              var xrefHandle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
              entity = PeltelinSigns.GetXrefChildId(xrefHandle, handle);
            }
            if (postId == entity)
            {
              line = (Line)tr.GetObject(entId, OpenMode.ForWrite);
              line.Erase();
              continue;
            }
            // As in GetPanelConnectorIds, only the first panel at values[3] is compared with
            // panelIds.
            handle = new Handle(Convert.ToInt64(values[3].Value.ToString(), 16));
            entity = ObjectId.Null;
            Active.Database.TryGetObjectId(handle, out entity);
            foreach (var panelId in panelIds)
            {
              if (panelId == entity)
              {
                line = (Line)tr.GetObject(entId, OpenMode.ForWrite);
                line.Erase();
              }
            }
          }
          // A commit is required here, unlike in the read-only scans, because the erasures are
          // made in this transaction.
          tr.Commit();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - RemoveConnectors: " + ex.Message);
      }
    }
    /// <summary>
    /// Adds a new line between the two computed ends to model space and returns its id, or Null
    /// when no ends could be computed or on error. The line goes on the configured connector layer
    /// only when that setting is on, the name is not empty and the layer exists; otherwise its
    /// layer is not set here.
    /// </summary>
    internal static ObjectId CreateConnectLine(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId)
    {
      try
      {
        var points = GetConnectLine(panelIds, postId, postXrefId);
        // Anything other than exactly two points means GetConnectLine gave no result.
        if (points == null || points.Count != 2) return ObjectId.Null;
        var line = new Line(points[0], points[1]);
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {
          if (Properties.Settings.Default.userConnectorLayerUsed)
          {
            LayerTable oLayerTable;
            oLayerTable = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
            if (!string.IsNullOrEmpty(Properties.Settings.Default.userConnectorLayer) && oLayerTable.Has(Properties.Settings.Default.userConnectorLayer))
              line.Layer = Properties.Settings.Default.userConnectorLayer;
          }
          var blockTable = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
          var blockTableRecord = (BlockTableRecord)tr.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
          var lineId = blockTableRecord.AppendEntity(line);
          // The new line must be registered with the transaction so that it is kept on commit.
          tr.AddNewlyCreatedDBObject(line, true);
          tr.Commit();
          return lineId;
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - CreateConnectLine: " + ex.Message);
      }
      return ObjectId.Null;
    }
    /// <summary>
    /// Moves both ends of an existing line to the given points. Each displacement is the target
    /// minus the current end, so transforming the current end lands exactly on the target: an end
    /// at (2,3,0) with target (5,1,0) gets displacement (3,-2,0). The result is false on every
    /// path, and MoveConnector does not read it.
    /// </summary>
    private static bool MoveLine(ObjectId connectorId, Point3d startPoint, Point3d endPoint)
    {
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
          Line line = (Line)tr.GetObject(connectorId, OpenMode.ForWrite);
          var matrix = Matrix3d.Displacement(startPoint - line.StartPoint);
          line.StartPoint = line.StartPoint.TransformBy(matrix);
          matrix = Matrix3d.Displacement(endPoint - line.EndPoint);
          line.EndPoint = line.EndPoint.TransformBy(matrix);
          tr.Commit();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - MoveLine: " + ex.Message);
      }
      return false;
    }
    /// <summary>
    /// Lists every live LINE in model space that carries a Connector xrecord. Panels and posts get
    /// Connector xrecords too, but the LINE filter leaves them out unless one of them is itself a
    /// line. An empty list is returned on error.
    /// </summary>
    private static List<ObjectId> GetConnectors()
    {
      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
        {   //'start transaction
          var ids = new List<ObjectId>();
          BlockTable blockTable = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
          BlockTableRecord blockTableRecord = (BlockTableRecord)tr.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForRead);
          foreach (ObjectId entId in blockTableRecord)
          {
            if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased) continue;
            if (entId.ObjectClass.DxfName != "LINE") continue;
            if (!PeltelinSigns.ContainsXrecord(entId, "Connector")) continue;
            ids.Add(entId);
          }
          tr.Commit();
          return ids;
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("Connector - GetConnectors: " + ex.Message);
      }
      return new List<ObjectId>();
    }
    //*****************************************************
    //'Connect panel to an Xref post
    //*****************************************************
    [CommandMethod("FDOTCONNECTXREF")]
    public static void CreateConnectorXref()
    {
      // Command that connects a picked panel's assembly to a block inside an xref. After the panel
      // pick, the jig lets the user hover over nested xref blocks and pick one, and the chosen
      // xref insert and block ids go to AddConnector. AUTOSNAP is saved first and restored in the
      // finally block.
      int autoSnap = int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("AUTOSNAP").ToString());

      try
      {
        using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
        {   //'start transaction
          var panelIds = new List<ObjectId>();
          Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", 0);
          Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
          var opt = new PromptSelectionOptions();
          opt.MessageForAdding = "\nSelect the sign panel:";
          opt.SingleOnly = true;
          var PromptSelectionResult = Active.Editor.GetSelection(opt);
          // Only a null selection is rejected here, and objects without a Panel xrecord are
          // filtered out just below.
          if (PromptSelectionResult.Value == null)
          {
            PeltelinSigns.DisplayMessage("Not a valid panel.", false);
            return;
          }
          foreach (SelectedObject s in PromptSelectionResult.Value)
          {
            if (PeltelinSigns.ContainsXrecord(s.ObjectId, "Panel")) panelIds.Add(s.ObjectId);
          }
          if (panelIds.Count == 0)
          {
            PeltelinSigns.DisplayMessage("Not a valid panel.", false);
            return;
          }
          // Sorting by handle makes panelIds[0], whose assembly name is used, the selected panel
          // with the lowest handle.
          panelIds = panelIds.OrderBy(p => p.Handle.Value).ToList();
          var location = new Point3d();
          // Constructing the jig scans the current space's xrefs into its block list and creates
          // the hover window, so it must happen before Run.
          var jig = new ConnectXrefJig();
          var errorMsg = jig.Run(ref location);
          // Finished closes the hover window whether or not a point was picked.
          jig.Finished();
          // Run reports a cancelled pick by setting the point to the origin, so a pick exactly at
          // the origin is handled as a cancel as well.
          if (location.IsEqualTo(Point3d.Origin))
          {
            //'user escaped
            if (!string.IsNullOrWhiteSpace(errorMsg)) PeltelinSigns.DisplayMessage(errorMsg, false);
            return;
          }
          // BlockId comes from the last hit test, which Run repeats at the picked point, so Null
          // means the pick was not inside any nested xref block's box.
          if (jig.BlockId.IsNull)
          {
            PeltelinSigns.DisplayMessage("No Xref block selected.", false);
            return;
          }
          string assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(panelIds[0]);
          // The selected panels serve only to find the assembly name, because AddConnector loads
          // the assembly's panels itself.
          AddConnector(assemblyName, jig.XrefId, jig.BlockId);
          Active.Editor.Regen();
          tr.Commit();
        }
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("ConnectorXref - CreateConnectorXref: " + ex.Message);
      }
      finally
      {
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", autoSnap);
      }
    }
    /// <summary>
    /// Replaces any connector for this assembly with one to a post inside an xref. Existing
    /// connectors that point to the post, or that have one of these panels first, are erased, and
    /// then a new one is drawn using xrefId to transform the post's extents. Nothing is done if the
    /// panel list is empty or the xref or post id is Null. GetAssemblyIds(assemblyName, true,
    /// false) supplies the panels.
    /// </summary>
    internal static void AddConnector(string assemblyName, ObjectId xrefId, ObjectId postId)
    {
      try
      {
        var panelIds = PeltelinSigns.GetAssemblyIds(assemblyName, true, false);
        if (panelIds.Count == 0 || xrefId.IsNull || postId.IsNull) return;
        RemoveConnectors(panelIds, postId);
        ConnectPanelPost(panelIds, postId, xrefId);
      }
      catch (System.Exception ex)
      {
        Common.LogUtility.Log("ConnectorXref - AddConnector: " + ex.Message);
      }
    }
    /// <summary>
    /// Interactive picker for a block nested in an xref. On construction it records the host-space
    /// bounding box of each nested block reference. While the cursor moves, it hit-tests those
    /// boxes and shows the hit's xref and block names in a floating window, and after the pick
    /// XrefId and BlockId give the chosen block. Callers construct it, call Run, then call
    /// Finished.
    /// </summary>
    public class ConnectXrefJig
    {
      /// <summary>
      /// Last cursor position in screen pixels, used to place the floating window.
      /// </summary>
      private System.Drawing.Point screenPoint = System.Drawing.Point.Empty;
      /// <summary>
      /// Box index built by GetXref and queried on every cursor move.
      /// </summary>
      private BlockXref blockXref = new BlockXref();
      /// <summary>
      /// Floating label window, hidden when the cursor is over no block and closed by Finished.
      /// </summary>
      private BelneVel.Forms.WindowBlock windowBlock = null;
      /// <summary>
      /// Errors while building are logged, which leaves an empty or partial box list, and the jig
      /// then finds fewer or no blocks.
      /// </summary>
      public ConnectXrefJig()
      {
        try
        {
          windowBlock = new WindowBlock();
          GetXref();
        }
        catch (System.Exception ex)
        {
          Common.LogUtility.Log("ConnectXrefJig - ConnectXrefJig: " + ex.Message);
        }
      }
      /// <summary>
      /// Prompts for a point while PointMonitor feeds each cursor position to UpdatePosition.
      /// PointMonitor is removed before it is added, so it is registered only once even if a
      /// handler remains from an earlier run, and the finally block removes it again. A cancelled
      /// prompt sets insertPoint to the origin. A pick sets insertPoint and reruns the hit test at
      /// the exact point, so BlockCurrent matches the pick. Every path returns an empty message.
      /// </summary>
      public string Run(ref Point3d insertPoint)
      {
        try
        {
          Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
          Active.Editor.PointMonitor -= PointMonitor;
          Active.Editor.PointMonitor += PointMonitor;
          Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;
          PromptPointResult p = Active.Editor.GetPoint("\nSelect post in Xref:");
          if (p.Status != PromptStatus.OK)
          {
            insertPoint = Point3d.Origin;
            return string.Empty;
          }
          insertPoint = p.Value;
          UpdatePosition(p.Value);
          return string.Empty;
        }
        catch (System.Exception ex)
        {
          Common.LogUtility.Log("ConnectXrefJig - Run: " + ex.Message);
        }
        finally
        {
          Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
          Active.Editor.PointMonitor -= PointMonitor;
          Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;
        }
        return string.Empty;
      }
      /// <summary>
      /// Hit-tests at the computed point taken from the editor's input context.
      /// </summary>
      internal void PointMonitor(object sender, PointMonitorEventArgs e)
      {
        UpdatePosition(e.Context.ComputedPoint);
      }
      /// <summary>
      /// Sets BlockCurrent through GetBlock and updates the window: it is hidden on a miss; on a
      /// hit it is labelled, moved to the cursor's screen position, and shown modelessly if not
      /// already visible. Focus is handed back to the drawing after showing the window, so the
      /// point prompt keeps receiving input.
      /// </summary>
      internal void UpdatePosition(Point3d point)
      {
        try
        {
          bool found = blockXref.GetBlock(point.X, point.Y);
          if (!found)
          {
            if (windowBlock.Visibility != Visibility.Hidden) windowBlock.Hide();
            return;
          }
          screenPoint = System.Windows.Forms.Cursor.Position;
          windowBlock.SetText(blockXref.BlockCurrent.XrefName, blockXref.BlockCurrent.BlockName);
          windowBlock.Move(screenPoint.X, screenPoint.Y);
          if (windowBlock.Visibility != Visibility.Visible)
          {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModelessWindow(windowBlock, false);
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
          }
        }
        catch (System.Exception ex)
        {
          Common.LogUtility.Log("ConnectXrefJig - UpdatePosition: " + ex.Message);
        }
      }
      /// <summary>
      /// Builds the box index. For each block reference in the current space that resolves to an
      /// xref definition, every nested block reference with bounds is recorded, with its extents
      /// mapped through the outer insert's compound transform. Only block references placed
      /// directly in the xref definition are indexed, one level deep.
      /// </summary>
      private void GetXref()
      {
        try
        {
          using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
          {   //'start transaction
            var currentSpace = (BlockTableRecord)tr.GetObject(Active.Database.CurrentSpaceId, OpenMode.ForRead);
            foreach (ObjectId entId in currentSpace)
            {
              if (entId.ObjectClass.DxfName != "INSERT") continue;
              var br = (BlockReference)tr.GetObject(entId, OpenMode.ForRead);
              var xrefId = PeltelinSigns.GetXrefBlockTableRecord(entId);
              if (xrefId == ObjectId.Null) continue;
              var xrefTblRec = (BlockTableRecord)tr.GetObject(xrefId, OpenMode.ForRead);
              //'check each block
              foreach (ObjectId brId in xrefTblRec)
              {
                if (brId.ObjectClass.DxfName != "INSERT") continue;
                var nestedBlockRef = (BlockReference)tr.GetObject(brId, OpenMode.ForRead);
                var ext = new Extents3d();
                if (!nestedBlockRef.Bounds.HasValue) continue;
                ext = nestedBlockRef.GeometricExtents;
                // ext starts in xref coordinates, and the transform brings it into the host space
                // where cursor points are measured.
                ext.TransformBy(br.CompoundObjectTransform);
                // Middle values are averaged here, so a box from x=2 to x=6 gets MidX 4.
                blockXref.AddBlock(entId, brId, br.Name, nestedBlockRef.Name, ext.MinPoint.X, (ext.MinPoint.X + ext.MaxPoint.X) / 2.0, ext.MaxPoint.X, ext.MinPoint.Y, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2.0, ext.MaxPoint.Y);
              }
            }
            tr.Commit();
          }
        }
        catch (System.Exception ex)
        {
          Common.LogUtility.Log("ConnectXrefJig - GetXref: " + ex.Message);
        }
      }
      /// <summary>
      /// Closes the floating window, and any error while closing is logged.
      /// </summary>
      public void Finished()
      {
        try
        {
          if (windowBlock != null) windowBlock.Close();
        }
        catch (System.Exception ex)
        {
          Common.LogUtility.Log("ConnectXrefJig - Finished: " + ex.Message);
        }
      }
      /// <summary>
      /// Xref insert of the current hit, or Null when the last hit test found nothing.
      /// </summary>
      public ObjectId XrefId
      {
        get { return blockXref.BlockCurrent == null ? ObjectId.Null : blockXref.BlockCurrent.XrefId; }
      }
      /// <summary>
      /// Nested block reference of the current hit, or Null on a miss.
      /// </summary>
      public ObjectId BlockId
      {
        get { return blockXref.BlockCurrent == null ? ObjectId.Null : blockXref.BlockCurrent.BlockId; }
      }
      /// <summary>
      /// Plain list of block boxes with a linear hit test, where BlockCurrent holds the result of
      /// the most recent GetBlock call.
      /// </summary>
      class BlockXref
      {
        private List<BlockInfo> Blocks { get; set; }
        public BlockInfo BlockCurrent { get; set; }
        public BlockXref() { Blocks = new List<BlockInfo>(); }
        public void AddBlock(ObjectId xrefId, ObjectId blockId, string xrefName, string blockName, double minX,
          double midX, double maxX, double minY, double midY, double maxY)
        {
          try
          {
            var block = new BlockInfo();
            block.XrefId = xrefId;
            block.BlockId = blockId;
            block.XrefName = xrefName;
            // Strips the xref name plus one separator character from the block name when the name
            // is long enough, so xrefName SITE with blockName SITE|POST1 gives POST1. The prefix
            // is assumed, not compared, and a shorter name is kept whole.
            if (blockName.Length > xrefName.Length + 1) block.BlockName = blockName.Substring(xrefName.Length + 1);
            else block.BlockName = blockName;
            block.MinX = minX;
            block.MidX = midX;
            block.MaxX = maxX;
            block.MinY = minY;
            block.MidY = midY;
            block.MaxY = maxY;
            Blocks.Add(block);
          }
          catch (System.Exception ex)
          {
            Common.LogUtility.Log("ConnectXrefJig - AddBlock: " + ex.Message);
          }
        }
        /// <summary>
        /// Finds the boxes that contain the point, edges included, and picks the one whose center
        /// is nearest by x distance plus y distance. Example at (5,5): a box centered at (4,4)
        /// scores 2 and one centered at (8,5) scores 3, so the first wins. BlockCurrent is cleared
        /// first, so a miss leaves it null and XrefId and BlockId return Null.
        /// </summary>
        public bool GetBlock(double x, double y)
        {
          try
          {
            var boxes = new List<BlockInfo>();
            BlockCurrent = null;
            foreach (var block in Blocks)
            {
              if (block.MinX > x || block.MaxX < x) continue;
              if (block.MinY > y || block.MaxY < y) continue;
              boxes.Add(block);
            }
            if (boxes.Count == 0) return false;
            boxes = boxes.OrderBy(a => Math.Abs(a.MidX - x) + Math.Abs(a.MidY - y)).ToList();
            BlockCurrent = boxes.First();
            return true;
          }
          catch (System.Exception ex)
          {
            Common.LogUtility.Log("ConnectXrefJig - GetBlock: " + ex.Message);
          }
          return false;
        }
        /// <summary>
        /// Host-space bounding box of one nested block, together with its ids and display names.
        /// </summary>
        public class BlockInfo
        {
          public ObjectId XrefId { get; set; }
          public ObjectId BlockId { get; set; }
          public string XrefName { get; set; }
          public string BlockName { get; set; }
          public double MinX { get; set; }
          public double MidX { get; set; }
          public double MaxX { get; set; }
          public double MinY { get; set; }
          public double MidY { get; set; }
          public double MaxY { get; set; }
        }
      }
    }
  }
}
