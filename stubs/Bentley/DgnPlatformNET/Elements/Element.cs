// Stand-in for the host's element base (Bentley.DgnPlatformNET.Elements.Element), a view of the stand-in's ElementData.
// FromData makes the class named "<Type>Element" in this namespace (e.g. LineElement for a Line), or a plain Element.
// ApplyTransform moves its points (and a cell's recorded range).
using System;
using System.Reflection;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public partial class Element
    {
        protected internal Element(ElementData data)
        {
            Data = data;
        }

        protected internal ElementData Data { get; }

        public long ElementId
        {
            get { return Data.Id; }
        }

        public DgnModel DgnModel
        {
            get { return new DgnModel(Data.Model); }
        }

        /// <summary>The element's type code (None for a kind without one).</summary>
        public MSElementType ElementType
        {
            get { MSElementType type; return Enum.TryParse(Data.Type, out type) ? type : MSElementType.None; }
        }

        /// <summary>The complex element the element is a member of; the stand-in's elements stand alone (a cell keeps its
        /// members within it), so none.</summary>
        public Element ParentElement
        {
            get { return null; }
        }

        /// <summary>The element's handle in its file (the stand-in's elements are known by their id).</summary>
        public long ElementHandle
        {
            get { return Data.Id; }
        }

        public DgnModelRef DgnModelRef
        {
            get { return DgnModel; }
        }

        /// <summary>The id of the element's level in its file (an id of no level when the file lacks the level).</summary>
        public LevelId LevelId
        {
            get
            {
                LevelData level = Data.Model == null ? null : Data.Model.Design.FindLevel(Data.Level);
                return new LevelId(level == null ? -1 : level.Id);
            }
        }

        /// <summary>The model a new element is made for, until AddToModel adds it there.</summary>
        internal ModelData TargetModel { get; set; }

        public StatusInt AddToModel()
        {
            if (Data.Model != null || TargetModel == null)
                return StatusInt.Error;
            TargetModel.Add(Data);
            return StatusInt.Success;
        }

        public StatusInt DeleteFromModel()
        {
            if (Data.Model == null || !Data.Model.Elements.Remove(Data))
                return StatusInt.Error;
            Data.Model = null;
            return StatusInt.Success;
        }

        /// <summary>Moves the element's points (and a cell's recorded range) by the transform.</summary>
        public StatusInt ApplyTransform(TransformInfo transform)
        {
            for (int i = 0; i < Data.Points.Count; i++)
                Data.Points[i] = transform.Transform.Multiply(Data.Points[i]);
            string stored;
            if (Data.Values.TryGetValue("range", out stored))
            {
                double[] r = System.Array.ConvertAll(stored.Split(','), v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture));
                Bentley.GeometryNET.DPoint3d low = transform.Transform.Multiply(new Bentley.GeometryNET.DPoint3d(r[0], r[1])), high = transform.Transform.Multiply(new Bentley.GeometryNET.DPoint3d(r[2], r[3]));
                Data.Values["range"] = string.Join(",", System.Array.ConvertAll(new[] { low.X, low.Y, high.X, high.Y }, v => v.ToString("R", System.Globalization.CultureInfo.InvariantCulture)));
            }
            return StatusInt.Success;
        }

        /// <summary>The element a native element reference (a handle to the stand-in's element data, as native code holds
        /// it) stands for; the model reference is the element's own model here.</summary>
        public static Element GetFromElementRefAndModelRef(IntPtr elementRef, IntPtr modelRef)
        {
            if (elementRef == IntPtr.Zero)
                return null;
            return FromData((ElementData)System.Runtime.InteropServices.GCHandle.FromIntPtr(elementRef).Target);
        }

        /// <summary>The element a native element reference stands for (see GetFromElementRefAndModelRef).</summary>
        public static Element GetFromElementRef(IntPtr elementRef) => GetFromElementRefAndModelRef(elementRef, IntPtr.Zero);

        internal static Element FromData(ElementData data)
        {
            // a cell (kind "Cell") is the host's cell header element
            string kind = data.Type == "Cell" ? "CellHeader" : data.Type;
            Type type = typeof(Element).Assembly.GetType(typeof(Element).Namespace + "." + kind + "Element");
            if (type == null || !typeof(Element).IsAssignableFrom(type))
                return new Element(data);
            return (Element)Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { data }, null);
        }
    }
}
