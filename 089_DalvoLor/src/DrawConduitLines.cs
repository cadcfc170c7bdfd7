/*
 * Managed-API drawing tool that collects clicked points into a line string on the conduit level
 * and, on Reset, adds it to the active model with a pay item item type attached. The first data
 * point begins dynamics. Each dynamic frame stores the cursor as temppoint and draws a temporary
 * line string of the collected points plus that cursor point. Reset sets isfinished so the cursor
 * point is left out, writes the element and reinitializes the tool; restarting installs a fresh
 * instance, so collected points are not carried over.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace DalvoLor
{
    public class DrawConduitLines : DgnPrimitiveTool
    {
        //------------------------------------------------
        // PRIVATE VARIABLES
        private const int BYLEVEL = -1;
        /// <summary>
        /// COLOR_BYLEVEL and WEIGHT_BYLEVEL are passed to the properties setter in CreateElement.
        /// </summary>
        private const uint COLOR_BYLEVEL = uint.MaxValue;
        private const uint COLOR_BYCELL = 0x7FFFFFFE;
        private const uint STYLE_BYLEVEL = uint.MaxValue;
        private const uint STYLE_BYCELL = 0x7FFFFFFE;
        private const uint WEIGHT_BYLEVEL = uint.MaxValue;
        private const uint WEIGHT_BYCELL = uint.MaxValue - 1;
        private const uint LEVEL_BYCELL = 64;
        //------------------------------------------------
        // INSTANCE VARIABLES
        private List<DPoint3d> m_points;
        private string conduitlevel
        {
            get
            {
                if (Program.conduit != null)
                    return Program.conduit.ConduitPayItem.attributes.Layer;
                else
                    return "Default";
            }
        }

        /// <summary>
        /// Latest cursor position from OnDynamicFrame; CreateElement appends it while the tool is
        /// not finished.
        /// </summary>
        private DPoint3d temppoint {get;set;}
        //------------------------------------------------
        // CONSTRUCTORS from base class
        public DrawConduitLines(int toolId, int prompt) : base(toolId, prompt) 
        {
            m_points = new List<DPoint3d>();
        }
        //------------------------------------------------
        // FUNCTIONS

        protected override Boolean OnDataButton(DgnButtonEvent ev)
        {
            // Dynamics start with the first point only; BeginDynamics is not repeated for later
            // points.
            if (m_points.Count == 0)
                this.BeginDynamics();

            m_points.Add(ev.Point);
            return true;
        }

        protected override Boolean OnResetButton(DgnButtonEvent ev)
        {
            // Set before CreateElement so the final element holds only the clicked points, without
            // the cursor position.
            isfinished = true;
            Element line = CreateElement();
            // CreateElement returns null when there are no points or after a logged failure, and
            // then nothing is added.
            if (line != null) {
                PayItemItemTypes pit = new PayItemItemTypes();
                pit.Create();

                line.AddToModel();
                pit.Attach(line);
            }

            OnReinitialize();
            return true;
        }

        protected override void ExitTool()
        {
            // the tool ends....
            base.ExitTool();
        }

        // stop accepting points...
        private bool isfinished { get; set; }

        protected override void OnRestartTool()
        {
            // A fresh instance starts with an empty point list, and OnPostInstall resets
            // isfinished.
            DrawConduitLines.InstallNewInstance();
        }

        // set the datapoint type to snappable
        protected override void OnPostInstall()
        {
            isfinished = false;
            AccuSnap.SnapEnabled = true;

            base.OnPostInstall();
        }

        // create an instance of the tool and install it....
        public static void InstallNewInstance()
        {
            DrawConduitLines tool = new DrawConduitLines(0, 0);
            tool.InstallTool();
        }

        // draw data for dynamics...
        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            try
            {
                temppoint = ev.Point;
           
                Element templine = CreateElement();
                // With no points yet there is nothing to draw for this frame.
                if (templine == null)
                    return;

                RedrawElems redrawElems = new RedrawElems();
                redrawElems.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
                // TempDraw shows the preview without writing the element to the model.
                redrawElems.DrawMode = DgnDrawMode.TempDraw;
                redrawElems.DrawPurpose = DrawPurpose.Dynamics;
                redrawElems.DoRedraw(templine);
            }
            catch (Exception ex)
            {
                Program.Log("EXCEPTION :: OnDynamicFrame");
                Program.LogEx(ex);
            }


        }

        public Element CreateElement()
        {
            if (m_points.Count < 1)
                return null;

            try
            {
                // Points are copied so the cursor point added below never enters m_points.
                // Example: two clicks with the cursor elsewhere give three vertices during
                // dynamics and two after Reset.
                List<DPoint3d> temppoints = new List<DPoint3d>();
                for (int i = 0; i < m_points.Count; i++)
                    temppoints.Add(m_points[i]);

                if(!isfinished)
                    temppoints.Add(temppoint);

                LineStringElement lineelm = new LineStringElement(
                    Program.ActiveDgnModel,
                    null,
                    temppoints.ToArray());

                LevelId lvlid = Levels.LevelIdFromName(conduitlevel);
                LevelDefinitionLineStyle lvlDefnLstyle = Levels.LineStyleParamsFromLevelName(conduitlevel);
                ElementPropertiesSetter elemPropSetter = new ElementPropertiesSetter();
                elemPropSetter.SetColor(COLOR_BYLEVEL);
                elemPropSetter.SetWeight(WEIGHT_BYLEVEL);
                // The line style is applied only when the level lookup returned one.
                if (lvlDefnLstyle != null)
                    elemPropSetter.SetLinestyle(lvlDefnLstyle.Style, lvlDefnLstyle.GetStyleParams());

                elemPropSetter.SetLevel(lvlid);
                elemPropSetter.Apply(lineelm);

                return lineelm;
            }
            catch (Exception ex) {
                Program.Log("EXCEPTION :: CreateElement");
                Program.LogEx(ex);
            }

            return null;
        }

    }

}
