/*
 * Keeps an ordered list of terrain-model edit operations for a DTM entity source, replays them
 * against a DTM, and round-trips them through an XML string. ApplyEdits is called with
 * preTrianglution true to put the DTM back in data state and delete features by the editor's user
 * tag, and with false to run each EditOption in list order. EditXML builds its XML lazily from the
 * list and caches it, while AddEdit, RemoveEdit and the setter drop that cache. Each nested
 * EditOption subclass writes and reads its points as culture-invariant X, Y and Z attributes, and
 * ReadXML recreates subclasses from their element names.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Persistence.Operations;
using Bentley.ECObjects.Schema;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Objects.RuleManagement;

using Bentley.RalmeNo.Model;
using System.Globalization;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class DTMEntityEditorSource : DTMEntitySource
        {
        string m_editXML;  // need this for the "lazy" loading and to support the dropper control.
        /// <summary>
        /// Ordered edit operations, replayed first to last by ApplyEdits and serialized in the same
        /// order by CreateXML.
        /// </summary>
        List<EditOption> m_editOptions = new List<EditOption>();

        internal DTMEntityEditorSource ()
            {
            }

        internal static DTMEntityEditorSource Create()
            {
            return new DTMEntityEditorSource();
            }

        /// <summary>
        /// The objectSpace argument is not passed on, and the base receives null as its third
        /// argument.
        /// </summary>
        public DTMEntityEditorSource ( Bentley.RalmeNo.Model.CivilModel civModel,
                                       DTMEntity targetDTMEntity,
                                       Bentley.RalmeNo.Objects.IObjectTracker objectSpace ) : base(civModel, targetDTMEntity, null)
            {
            }

        /// <summary>
        /// Reading builds the XML from m_editOptions on first access and after any change, then
        /// reuses the cached string.
        /// </summary>
        public string EditXML
            {
            get
                {
                if (m_editXML == null)
                    m_editXML = CreateXML();
                return m_editXML;
                }
            set 
                {
                // ReadXML replaces the whole list, so a null or empty value leaves no edits at
                // all.
                ReadXML(value);
                // The cache is cleared rather than set to value, so the next read regenerates the
                // XML from the parsed options and drops any element that ReadXML skipped.
                m_editXML = null;
                }
            }

        override public void Delete(IObjectSpace objectSpace)
            {

            }

        override public DTMFeatureUserTagRange UserTagRange
            {
            get { return DTMFeatureUserTagRange.DTMFeaturesEditor; }
            }

        public override bool UpdateTarget(IObjectSpace objectSpace)
            {
            return true;
            }

        /// <summary>
        /// Two passes are expected: the true pass prepares the DTM, and the false pass replays the
        /// stored edits.
        /// </summary>
        public override void ApplyEdits(DTM dtm, bool preTrianglution)
            {
            if (preTrianglution)
                {
                dtm.ConvertToDataState();
                // This is the same user tag value that every EditOption subclass assigns to its
                // DTMEditor before editing.
                dtm.DeleteFeaturesByUserTag(160000000);
                }
            else
                {
                // Edits run in the order they were added, so each edit sees the surface left by
                // the ones before it; a vertex moved by one edit must be selected at its new
                // position by a later one.
                foreach (DTMEntityEditorSource.EditOption op in m_editOptions)
                {
                op.RunOption(dtm);
                }
            }
        }

        public override bool AllowManualEdit
            {
            get { return false; }
            }

        public override string SourceName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("DTMEditor"); }
            }
        public override string IconName
            {
            get { return "Civil_DTM_Editor"; }
            }
        /// <summary>
        /// Both AddEdit and RemoveEdit reset m_editXML so the next EditXML read reflects the
        /// change.
        /// </summary>
        public void AddEdit(EditOption edit)
            {
            m_editOptions.Add(edit);
            m_editXML = null;
            }
        public void RemoveEdit(EditOption edit)
            {
            m_editOptions.Remove(edit);
            m_editXML = null;
            }
        /// <summary>
        /// Returns the live list, so ApplyEdits sees changes made through it, but only AddEdit and
        /// RemoveEdit clear the cached XML.
        /// </summary>
        public IList<EditOption> Edits
            {
            get {return m_editOptions;}
            }
        /// <summary>
        /// Output has one "edits" root with one child per option named after its runtime class, for
        /// example an EditFlipEdge becomes an "EditFlipEdge" element holding a "Point" child with
        /// X, Y and Z attributes.
        /// </summary>
        string CreateXML()
            {
            XmlDocument doc = new System.Xml.XmlDocument();
            XmlNode eNode = doc.CreateElement("edits");
            doc.AppendChild(eNode);
            foreach (EditOption eo in m_editOptions)
                {
                // The element name must match one of the case labels in ReadXML, or that edit is
                // dropped when the XML is read back.
                XmlNode editNode = doc.CreateElement(eo.GetType().Name);
                eNode.AppendChild(editNode);
                eo.WriteXMLNode(editNode);
                }
            return doc.OuterXml;
            }
        void ReadXML(string xmlValue)
        {
            // Clearing happens before parsing, so malformed XML that makes LoadXml throw still
            // leaves the list empty.
            m_editOptions.Clear();
            if (string.IsNullOrEmpty(xmlValue))
                return;
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xmlValue);
            // Only the "edits" root is read; if it is missing, node is null and the loop throws.
            XmlNode node = doc["edits"];
            foreach (XmlNode editNode in node.ChildNodes)
            {
                EditOption eo = null;
                switch (editNode.Name)
                    {
                    case "EditDeleteTrianglesByLine":
                        eo = new EditDeleteTrianglesByLine();
                        break;
                    case "EditDeleteVertex":
                        eo = new EditDeleteVertex();
                        break;
                    case "EditDeleteFeature":
                        eo = new EditDeleteFeature();
                        break;
                    case "EditInsertVertex":
                        eo = new EditInsertVertex();
                        break;
                    case "EditDeleteTriangle":
                        eo = new EditDeleteTriangle();
                        break;
                    case "EditFlipEdge":
                        eo = new EditFlipEdge();
                        break;
                    case "EditMoveVertex":
                        eo = new EditMoveVertex();
                        break;
                    }

                // Element names without a matching case are skipped silently.
                if (eo != null)
                    {
                    eo.ReadXMLNode(editNode);
                    m_editOptions.Add(eo);
                    }
                }
            }

        /// <summary>
        /// Base for one replayable edit: subclasses apply themselves to a DTM in DoOption and store
        /// their own points through the protected point helpers.
        /// </summary>
        public abstract class EditOption
            {
            protected abstract void DoOption(DTM dtm);
            public abstract void ReadXMLNode(XmlNode node);
            public abstract void WriteXMLNode(XmlNode node);

            public void RunOption(DTM dtm)
                {
                DoOption(dtm);
                }

            private void AddDoubleAttribute(System.Xml.XmlNode node, string name, double value)
                {
                XmlNode attr = node.OwnerDocument.CreateNode(XmlNodeType.Attribute, name, "");
                // Invariant culture keeps the decimal point fixed, so 1.5 is written as "1.5" on
                // any machine and GetDoubleAttribute parses it back the same way.
                attr.Value = value.ToString(System.Globalization.CultureInfo.InvariantCulture);
                node.Attributes.SetNamedItem(attr);
                }

            protected void AddDPoint3d(System.Xml.XmlNode node, string name, Bentley.GeometryNET.DPoint3d pt)
                {
                XmlElement pointNode = node.OwnerDocument.CreateElement(name);
                // XML Format should always be culture invariant
                AddDoubleAttribute(pointNode, "X", pt.X);
                AddDoubleAttribute(pointNode, "Y", pt.Y);
                AddDoubleAttribute(pointNode, "Z", pt.Z);
                node.AppendChild(pointNode);
                }

            private double GetDoubleAttribute(System.Xml.XmlNode node, string name)
                {
                // A missing attribute makes node.Attributes[name] null, and this line throws.
                return Convert.ToDouble(node.Attributes[name].Value, CultureInfo.InvariantCulture);
                }

            protected void GetDPoint3d(System.Xml.XmlNode node, string name,out DPoint3d pt)
                {
                // Takes the first child element with the given name, which AddDPoint3d created.
                XmlElement pointNode = node[name];
                pt = DPoint3d.FromXYZ(
                        GetDoubleAttribute(pointNode,"X"),
                        GetDoubleAttribute(pointNode,"Y"),
                        GetDoubleAttribute(pointNode,"Z")
                       );
                }
            }
        /// <summary>
        /// Stores a single location in a child element named "Point".
        /// </summary>
        public abstract class SinglePointOption:EditOption
            {
            DPoint3d m_point;

            public DPoint3d Point {get {return m_point;} set {m_point = value;} }

            public override void ReadXMLNode(XmlNode node)
                {
                GetDPoint3d(node, "Point", out m_point);
                }

            public override void WriteXMLNode(XmlNode node)
                {
                AddDPoint3d(node, "Point", m_point);
                }
            }
        /// <summary>
        /// Stores two locations in child elements named "FirstPoint" and "SecondPoint".
        /// </summary>
        public abstract class TwoPointOption : EditOption
            {
            DPoint3d m_firstPoint;
            DPoint3d m_secondPoint;
            public DPoint3d FirstPoint { get { return m_firstPoint; } set { m_firstPoint = value; } }
            public DPoint3d SecondPoint { get { return m_secondPoint; } set { m_secondPoint = value; } }

            public override void ReadXMLNode(XmlNode node)
                {
                GetDPoint3d(node, "FirstPoint", out m_firstPoint);
                GetDPoint3d(node, "SecondPoint", out m_secondPoint);
                }

            public override void WriteXMLNode(XmlNode node)
                {
                AddDPoint3d(node, "FirstPoint", m_firstPoint);
                AddDPoint3d(node, "SecondPoint", m_secondPoint);
                }
            }
        public class EditDeleteTrianglesByLine : TwoPointOption
            {
            /// <summary>
            /// The two points give the line whose crossed triangles are selected; deletion runs
            /// only if the editor reports it can delete them.
            /// </summary>
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                te.SelectTrianglesByLine(new DPoint3d[] { FirstPoint, SecondPoint});
                // The flag is set after selection but before the CanDeleteTrianglesByLine check.
                te.CanDeleteInternalTriangles = true;
                if (te.CanDeleteTrianglesByLine())
                    te.DeleteTrianglesByLine();
                }
            }
        public class EditMoveVertex : TwoPointOption
            {
            /// <summary>
            /// Selects the vertex at FirstPoint and moves it to SecondPoint without a prior
            /// capability check.
            /// </summary>
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                te.SelectVertex(FirstPoint);
                te.MoveVertex(SecondPoint);
                }
            }
        public class EditDeleteVertex : SinglePointOption
            {
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                te.SelectVertex(Point);
                if (te.CanDeleteVertex())
                    te.DeleteVertex();
                }
            }
        public class EditDeleteFeature : SinglePointOption
            {
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                // The selected feature is deleted with no CanDelete check, unlike the vertex and
                // triangle edits.
                te.SelectFeature(Point, true);
                te.DeleteFeature();
                }
            }
        public class EditInsertVertex : SinglePointOption
            {
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                // Adds a vertex at Point directly, with no selection step.
                te.AddVertex(Point);
                }
            }
        public class EditDeleteTriangle : SinglePointOption
            {
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                // Here the flag is set before SelectTriangle, while the by-line edit sets it after
                // selecting.
                te.CanDeleteInternalTriangles = true;
                te.SelectTriangle(Point);
                if (te.CanDeleteTriangle())
                    te.DeleteTriangle();
                }
            }
        public class EditFlipEdge : SinglePointOption
            {
            protected override void DoOption(DTM dtm)
                {
                DTMEditor te = DTMEditor.GetDTMEditor(dtm);
                te.UserTag = 160000000;
                // Selects the triangle edge found from Point and swaps it only if the editor
                // allows it.
                te.SelectLine(Point);
                if (te.CanSwapLine())
                    te.SwapLine();
                }
            }
        }
    }
