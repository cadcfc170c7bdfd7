// Stand-in for the host's managed coordinate system (Bentley.GeoCoordinatesNET.BaseGCS), which wraps a native
// coordinate system object (its peer); wrappers made from the same peer share it. A coordinate system made by key name
// reads its definition from the stand-in's own small library (CoordinateSystemLibrary) into a new definition object,
// whose peer is a handle of its own; an unknown key fails. A peer the stand-in did not hand out (a native object) has an
// empty definition.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Bentley.GeoCoordinatesNET
{
    public partial class BaseGCS : IDisposable
    {
        private sealed class Definition
        {
            public string Name, Description = string.Empty, Projection = string.Empty, DatumName = string.Empty, EllipsoidName = string.Empty,
                Units = string.Empty, Group = string.Empty, VerticalDatum = string.Empty;
            public int EPSGCode;
            public bool CanEdit;
        }

        private static readonly Dictionary<IntPtr, Definition> s_definitions = new Dictionary<IntPtr, Definition>();
        private readonly Definition m_definition;

        public BaseGCS(IntPtr peer)
        {
            Peer = peer;
            lock (s_definitions)
            {
                if (!s_definitions.TryGetValue(peer, out m_definition))
                    m_definition = new Definition();
            }
        }

        /// <summary>The coordinate system of that key name in the library; ConstructorFailure when there is none.</summary>
        public BaseGCS(string keyName)
        {
            CoordinateSystemLibrary.Definition definition = CoordinateSystemLibrary.Find(keyName);
            if (definition == null)
                throw new GeoCoordinateException.ConstructorFailure("No coordinate system named " + keyName);
            m_definition = new Definition
            {
                Name = definition.Name,
                Description = definition.Description,
                Projection = definition.Projection,
                DatumName = definition.Datum,
                EllipsoidName = definition.Ellipsoid,
                Units = definition.Units,
                Group = definition.Group,
                EPSGCode = definition.EPSGCode,
            };
            Peer = GCHandle.ToIntPtr(GCHandle.Alloc(m_definition));
            lock (s_definitions)
                s_definitions.Add(Peer, m_definition);
        }

        /// <summary>The native coordinate system this object wraps; zero once disposed.</summary>
        public IntPtr Peer { get; private set; }

        public string Name { get { return m_definition.Name; } set { m_definition.Name = value; } }
        public string Description { get { return m_definition.Description; } set { m_definition.Description = value; } }
        public string Projection { get { return m_definition.Projection; } set { m_definition.Projection = value; } }
        public string DatumName { get { return m_definition.DatumName; } set { m_definition.DatumName = value; } }
        public string EllipsoidName { get { return m_definition.EllipsoidName; } set { m_definition.EllipsoidName = value; } }
        public string Units { get { return m_definition.Units; } set { m_definition.Units = value; } }
        public string Group { get { return m_definition.Group; } set { m_definition.Group = value; } }
        public string VerticalDatum { get { return m_definition.VerticalDatum; } set { m_definition.VerticalDatum = value; } }

        /// <summary>Whether the definition may be changed (a property editor sets it while it edits).</summary>
        public bool CanEdit { get { return m_definition.CanEdit; } set { m_definition.CanEdit = value; } }

        /// <summary>Ends an edit: the definition is taken as it stands and can no longer be changed.</summary>
        public void DefinitionComplete()
        {
            m_definition.CanEdit = false;
        }

        /// <summary>The EPSG code; 0 when there is none (a datum code is not looked for by the stand-in).</summary>
        public int GetEPSGCode(bool noSearch)
        {
            return m_definition.EPSGCode;
        }

        /// <summary>True when the definition is complete; otherwise the missing parts are listed.</summary>
        public bool Validate(out string[] errors)
        {
            var missing = new List<string>();
            if (string.IsNullOrEmpty(Name)) missing.Add("Name");
            if (string.IsNullOrEmpty(Projection)) missing.Add("Projection");
            if (string.IsNullOrEmpty(DatumName) && string.IsNullOrEmpty(EllipsoidName)) missing.Add("Datum");
            if (string.IsNullOrEmpty(Units)) missing.Add("Units");
            errors = missing.ToArray();
            return missing.Count == 0;
        }

        protected virtual void Dispose(bool disposing)
        {
            Peer = IntPtr.Zero;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
