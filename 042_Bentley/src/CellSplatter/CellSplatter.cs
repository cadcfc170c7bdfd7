using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;

namespace CellSplatter
  {
  #region add-in
  // Attribute required to identify this function as an MDL Entry Point.
  // Specify the MdlTaskID as the name of the wrapper ie dotnet.dll
  [AddInAttribute (MdlTaskID = "CellSplatter")]
  public class CellSplatterAddIn : AddIn
    {
    public static CellSplatterAddIn Addin;
    public CellSplatterAddIn(IntPtr mdlDesc) : base(mdlDesc)
      {
      Addin = this;
      }

    internal static CellSplatterAddIn Instance()
      {
      return Addin;
      }

    protected override int Run(String[] commandLine)
      {
      // Set again here in case Run is called on a different instance than the one that was last
      // constructed. Instance() relies on this field when the form is attached.
      Addin = this;
      ReloadEvent += new ReloadEventHandler (this.ItemInstanceCollector_ReloadEvent);
      UnloadedEvent += new UnloadedEventHandler (this.ItemInstanceCollector_UnloadedEvent);
      return 0;
      }

    private void ItemInstanceCollector_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
      {
      }
    private void ItemInstanceCollector_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
      {
      }

    protected override void OnUnloading(UnloadingEventArgs eventArgs)
      {
      // Perform clean-up operations.
      base.OnUnloading(eventArgs); // Must be called.
      }
    }
  #endregion

  // This class is used to pass data to and from the Cell Splatter Form
  public class CellSplatterFormData
    {
    public string CellName { get; set; } = "";
    public int    Quanity { get; set; } = 0;
    public bool   RandomAngle { get; set; } = false;
    public bool   RandomScale { get; set; } = false;
    public int    Scale { get; set; } = 0;
    public int    MaximumScale { get; set; } = 0;
    }

  class FenceByElementTool :  DgnElementSetTool
    {
    private FenceByElementTool()
      {
      }

    protected override void OnPostInstall()
      {
      NotificationManager.OutputPrompt("Select an element to define fence from");
      }
    protected override bool OnDataButton(DgnButtonEvent ev)
      {
      HitPath elemHit = DoLocate(ev, true, 1);
 
      List<DPoint3d> fenceVertices = new List<DPoint3d>();  // The list of vertices that make up the fence

      if (elemHit != null)
        {
        //let's use this to get an element from an end user
        Bentley.DgnPlatformNET.Elements.Element fenceElem = elemHit.GetHeadElement();
        Viewport vp = Session.GetActiveViewport();
        if (StatusInt.Success == FenceManager.DefineByElement(fenceElem, vp))
          {
          //let the com fence update itself. Must manually perform update since we are not using
          //FenceCommands.DefineByElement. 
          Session.Instance.Keyin("UPDATE VIEW EXTENDED");

          Bentley.Interop.MicroStationDGN.Fence comFence = Utilities.ComApp.ActiveDesignFile.Fence;

          Bentley.Interop.MicroStationDGN.Element unkElem = comFence.CreateElement();
          if (unkElem.IsShapeElement())
            {
            Bentley.Interop.MicroStationDGN.ShapeElement comElem = unkElem as Bentley.Interop.MicroStationDGN.ShapeElement;
            // Get the vertices from the element.
            Point3d[] vertices = comElem.GetVertices();

            // Add the vertices to the list of fence vertices.
            foreach (Point3d vertex in vertices)
              {
              DPoint3d point = new DPoint3d(vertex.X, vertex.Y, vertex.Z);
              fenceVertices.Add(point);
              }
            }
          else if (unkElem.IsComplexShapeElement())
            {
            Bentley.Interop.MicroStationDGN.ComplexShapeElement comElem = unkElem as Bentley.Interop.MicroStationDGN.ComplexShapeElement;
            // Arcs in the complex shape are broken into vertices using a tolerance of .01.
            Point3d[] vertices = comElem.ConstructVertexList(.01);
            foreach (Point3d vertex in vertices)
              {
              DPoint3d point = new DPoint3d(vertex.X, vertex.Y, vertex.Z);
              fenceVertices.Add(point);
              }
            }
          else if (unkElem.IsEllipseElement())
            {
            Bentley.Interop.MicroStationDGN.EllipseElement ellipseElem = unkElem.AsEllipseElement();
            var calMaxElemLen = ellipseElem.Perimeter();  // Max possible fence distance = perimeter of ellipse
            var fenceAddInIncrement = 0.5;
            double totalIncrements = calMaxElemLen / fenceAddInIncrement;

            // Samples a point every 0.5 units along the perimeter, counting from distance 0. A
            // perimeter of 10 gives totalIncrements 20, so i runs 0..20 and yields 21 points, the
            // last at distance 10. A perimeter of 10.3 also gives 21 points, and the last sits at
            // 10.0, just short of the start.
            for (int i = 0; i <= totalIncrements; i++)
              {
              // Using the ellipse elem object. Create a fence by picking nodes around radius of ellipse 
              //   and adding them to list of vertices (DPoint3d).  
              // Start by grabbing the first node at 0 or calMaxElemLen (beginning to ending)
              Point3d point3d = ellipseElem.PointAtDistance(fenceAddInIncrement * i);
              DPoint3d point = new DPoint3d(point3d.X, point3d.Y, point3d.Z);
              fenceVertices.Add(point);
              }
            }
          // Reads the settings from the form held in Keyins, so OpenCellSplatter must have run
          // first. If the fence element is none of the three handled types, fenceVertices stays
          // empty and is still passed on.
          SplatterCells.PlaceCells(CellSplatter.Keyins.cellSplatterForm.cellSplatterFormData, CellSplatter.Keyins.cellSplatterForm.cellData, fenceVertices);

          }
        // The tool exits only after a successful locate. A miss returns true and leaves the tool
        // waiting for another pick.
        ExitTool();
        }
      return true;
      }

    /// <summary>
    /// Located elements are never changed, because this returns Error for every element.
    /// </summary>
    public override Bentley.DgnPlatformNET.StatusInt OnElementModify(Bentley.DgnPlatformNET.Elements.Element element)
      {
      return Bentley.DgnPlatformNET.StatusInt.Error;
      }

    protected override void OnRestartTool()
      {
      InstallNewInstance();
      }

    /// <summary>
    /// The constructor is private, so this is the only way to start the tool. OnRestartTool also
    /// comes through here to get a fresh instance.
    /// </summary>
    public static void InstallNewInstance()
      {
      FenceByElementTool tool = new FenceByElementTool();
      tool.InstallTool();
      }
    }

  class PlaceCellTool : DgnElementSetTool
    {
    private PlaceCellTool()
      {
      }

    protected override void OnPostInstall()
      {
      NotificationManager.OutputPrompt("Select Cell Placement Location. Reset to complete.");
      }
    protected override bool OnDataButton(DgnButtonEvent ev)
      {
      NotificationManager.OutputPrompt("OnDataButton");

      DPoint3d ptToLocate = ev.Point;
      // Every data point places one cell, and the tool stays active until reset.
      SplatterCells.PlaceCell(CellSplatter.Keyins.cellSplatterForm.cellSplatterFormData, CellSplatter.Keyins.cellSplatterForm.cellData, ptToLocate);

      return true;
      }

    protected override bool OnResetButton(DgnButtonEvent ev)
      {
      // Reset ends placement by returning to the default command.
      Utilities.ComApp.CommandState.StartDefaultCommand();
      return true;
      }
    public override Bentley.DgnPlatformNET.StatusInt OnElementModify(Bentley.DgnPlatformNET.Elements.Element element)
      {
      return Bentley.DgnPlatformNET.StatusInt.Error;
      }

    protected override void OnRestartTool()
      {
      InstallNewInstance();
      }

    public static void InstallNewInstance()
      {
      PlaceCellTool tool = new PlaceCellTool();
      tool.InstallTool();
      }
    }

  //  Keyins are ways to call code by calling a funcion preceeded by a "$" in the Place Keyins dialog box. They are helpful for 
  //   debugging or calling on two or more functions at the same time.
  public sealed class Keyins
    {
    // All keyin commands are functions that take an unparsed input string returning void
    public static CellSplatterForm cellSplatterForm;

    public static void OpenCellSplatter(string unparsed)
      {
      // Each call replaces the static form, so both tools read the form that was opened most
      // recently.
      cellSplatterForm = new CellSplatterForm();
      cellSplatterForm.AttachAsTopLevelForm(CellSplatterAddIn.Instance(), true);
      cellSplatterForm.Show();
      }

    public Keyins() { }
    }

  }
