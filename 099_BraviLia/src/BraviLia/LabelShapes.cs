/*
 * Builds an outline cell around a text or text-node label, sized from its text style and the
 * annotation scale. LabelCell measures the text, then picks the shape: a four-line box for posts,
 * or for anything else two horizontal lines joined by two arcs. The corner points and the element
 * list are fields shared between the drawing steps. So SetRemainingBoxPoints must run before any
 * assembly step, and each Draw method starts a fresh element list.
 */
using System.Collections.Generic;
using System.Windows;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal class LabelShapes
    {
       /// <summary>
       /// point0 to point3 are the top-left, top-right, bottom-right and bottom-left corners when
       /// the text width is positive. poc holds the through point of the arc being built.
       /// </summary>
       private Point3d point1;
       private Point3d point2;
       private Point3d point3;
       private Point3d poc;

        List<Element> elements;

        /// <summary>
        /// Text nodes are tested before plain text elements. Any other element yields null, as does
        /// a text node with no lines.
        /// </summary>
        public CellElement LabelCell
        {
            get
            {
                if (element.IsTextNodeElement())
                {
                    return DrawShapeOnTextNode();
                }
                else if (element.IsTextElement())
                {
                    return DrawShapeOnTextElement();
                }

                return null;
            }
        }
        private Bentley.DgnPlatformNET.Elements.Element currentelement
        {
            get
            {
                long ulongId = element.ID64;
                ElementId id = new ElementId(ref ulongId);
                return SignsApp.GetActiveDgnModel().FindElementById(id);
            }
        }

        private double factor { get; set; }

        private enum TextPosition
        {
            Left,
            Right,
            Center,
        }

        private Element element { get; set; }

       private double textheight { get; set; }
       private double textlengthxwidth { get; set; }

        private MsdTextJustification justification { get; set; }
        /// <summary>
        /// Maps the three left and three center justifications. Every other value, including the
        /// right ones, counts as Right.
        /// </summary>
        private TextPosition LabelPosition
        {
            get
            {
                if (justification == MsdTextJustification.msdTextJustificationLeftTop || justification == MsdTextJustification.msdTextJustificationLeftCenter 
                   || justification == MsdTextJustification.msdTextJustificationLeftBottom)
                {
                    return TextPosition.Left;
                }

                if (justification == MsdTextJustification.msdTextJustificationCenterTop || justification == MsdTextJustification.msdTextJustificationCenterCenter
                   || justification == MsdTextJustification.msdTextJustificationCenterBottom)
                {
                    return TextPosition.Center;

                }
                return TextPosition.Right;
            }
        }

        /// <summary>
        /// Starts from the high corner of the element range and moves X for left or center text,
        /// then lowers Y by an eighth of the text height. Example: range (0,0) to (10,2) with
        /// height 3, width 8 and center justification gives X = 10 − 5 − 4 = 1 and Y = 2 − 0.375 =
        /// 1.625.
        /// </summary>
        private Point3d point0
        {
            get
            {
                Point3d lowpoint =element.Range.High;
                if (LabelPosition == TextPosition.Left)
                {
                    lowpoint.X = element.Range.Low.X;
                }
                else if (LabelPosition == TextPosition.Center)
                {
                    lowpoint.X -= 0.5 * (element.Range.High.X - element.Range.Low.X);
                    lowpoint.X -= 0.5 * textlengthxwidth;
                }

                lowpoint.Y -=  0.125 * textheight;

                return lowpoint;

            }
        }
     /// <summary>
     /// Each arc's through point is half a text height below its start and half a text height
     /// sideways: the sign of factor picks the direction. With point0 (1, 1.625), height 3 and
     /// factor 1, the first arc passes through (2.5, 0.125) on its way to point3.
     /// </summary>
     private void AddRadiusComponents()
    {
            poc = point0;
            poc.X += factor * 0.5 * textheight;
            poc.Y -= 0.5 * textheight;

            Point3d startPoint = point0;
            Point3d pointOnCurve = poc;
            Point3d endPoint = point3;
            elements.Add((Element)SignsApp.microstation.CreateArcElement3(element, ref startPoint, ref pointOnCurve, ref endPoint));
            poc = point1;
            poc.X -= factor * 0.5 * textheight;
            poc.Y -= 0.5 * textheight;

            startPoint = point1;
            pointOnCurve = poc;
            endPoint = point2;
            elements.Add((Element)SignsApp.microstation.CreateArcElement3(element, ref startPoint, ref pointOnCurve, ref endPoint));
    }
        private void AssembleOvalElements()
        {
                    Point3d startPoint = point0;
                    Point3d endPoint = point1;
                    elements.Add((Element)SignsApp.microstation.CreateLineElement2(element, ref startPoint, ref endPoint));
                    startPoint = point2;
                    endPoint = point3;
                    elements.Add((Element)SignsApp.microstation.CreateLineElement2(element, ref startPoint, ref endPoint));
            // factor must be set before AddRadiusComponents, which reads it to place both arc
            // midpoints.
            factor = 1.0;
            if (LabelPosition == TextPosition.Left)
                    {
                        factor = -1.0;
                    }
                    AddRadiusComponents();
        }

        private CellElement DrawRadiusedShape()
        {
            
            elements = new List<Element>();
                SetRemainingBoxPoints();
                AssembleOvalElements();
            Element[] cellElements = elements.ToArray();
            Point3d origin = SignsApp.microstation.Point3dZero();
            return SignsApp.microstation.CreateCellElement1("ORDSIGNSOVL", ref cellElements, ref origin, false);
        }
    
        /// <summary>
        /// Derives the other three corners from point0. Continuing the example: (9, 1.625), (9,
        /// −1.375) and (1, −1.375).
        /// </summary>
        private void SetRemainingBoxPoints()
        {
            point1 = point0;
            point1.X += textlengthxwidth;

            point2 = point1;
            point2.Y -= textheight;


            point3 = point2;
            point3.X = point0.X;
        }
        private void AssembleBoxElements()
        {
            Point3d startPoint = point0;
            Point3d endPoint = point1;
            elements.Add((Element)SignsApp.microstation.CreateLineElement2(element, ref startPoint, ref endPoint));
            startPoint = point1;
            endPoint = point2;
            elements.Add((Element)SignsApp.microstation.CreateLineElement2(element, ref startPoint, ref endPoint));
            startPoint = point2;
            endPoint = point3;
            elements.Add((Element)SignsApp.microstation.CreateLineElement2(element, ref startPoint, ref endPoint));
            startPoint = point3;
            endPoint = point0;
            elements.Add((Element)SignsApp.microstation.CreateLineElement2(element, ref startPoint, ref endPoint));
        }

        private CellElement DrawRectangle()
        {
            elements = new List<Element>();
            SetRemainingBoxPoints();
            AssembleBoxElements();
            Element[] cellElements = elements.ToArray();
            Point3d origin = SignsApp.microstation.Point3dZero();
            return SignsApp.microstation.CreateCellElement1("ORDSIGNSBOX", ref cellElements, ref origin, false);
        }

        private string signcomponenttype { get; set; }

        private bool hasshape
        {
            get
            {
                var label = new LabelItemType(currentelement);
                return label.HasShape.Equals("NO") ? false : true;
            }
        }
        /// <summary>
        /// The comparison is exact and case-sensitive, and signcomponenttype must be non-null since
        /// Equals is called on it.
        /// </summary>
        private CellElement DrawShape()
        {
            if (signcomponenttype.Equals("POST"))
            {
                return DrawRectangle();
            }
            return DrawRadiusedShape();
        
        }
        private CellElement DrawShapeOnTextElement()
        {
            // The box height is 1.5 times the style height at annotation scale.
            textheight = 1.5 * PeltelinSigns.GetAnnoScale*element.AsTextElement().TextStyle.Height;
            // Width estimate uses trimmed length minus half a character. Example: "STOP" with
            // style width 0.2 at scale 10 gives 3.5 × 2 = 7. Empty text gives −0.5, so the width
            // points toward −X.
            double textsize = element.AsTextElement().Text.Trim().Length - 0.5;
            textlengthxwidth = PeltelinSigns.GetAnnoScale * element.AsTextElement().TextStyle.Width * textsize;
            justification = element.AsTextElement().TextStyle.Justification;
            return DrawShape();
        }

        private CellElement DrawShapeOnTextNode()
        {
            if (element.AsTextNodeElement().TextLinesCount == 0)
            {
                return null;
            }
            // Fallback sizes and left-bottom justification remain if the node yields no
            // sub-elements.
            textheight = 1.5 * PeltelinSigns.GetAnnoScale * 0.01;
            textlengthxwidth = PeltelinSigns.GetAnnoScale * 0.01;
            justification = MsdTextJustification.msdTextJustificationLeftBottom;
            var textNodeEnumerator = element.AsTextNodeElement().GetSubElements();
            textNodeEnumerator.Reset();
            // Only the first sub-element is measured; the loop breaks after one pass, so later
            // lines do not affect the shape.
            while (textNodeEnumerator.MoveNext())
            {
                textheight = 1.5 * PeltelinSigns.GetAnnoScale * textNodeEnumerator.Current.AsTextElement().TextStyle.Height;
                justification = textNodeEnumerator.Current.AsTextElement().TextStyle.Justification;
                double textsize = textNodeEnumerator.Current.AsTextElement().Text.Trim().Length - 0.5;
                textlengthxwidth = PeltelinSigns.GetAnnoScale * textNodeEnumerator.Current.AsTextElement().TextStyle.Width * textsize;
                break;
            }
            return DrawShape();
        }

        public LabelShapes(Element element, string signcomponenttype)
        {
            this.element = element;
            this.signcomponenttype = signcomponenttype;
        }
    }
}
