using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public abstract partial class Alignment
    {
        /// <summary>
        /// The key station lists of this alignment (an add-in's Test key-in reads them), walked through the engine's native
        /// collection as the other collections of the facade are.
        /// </summary>
        public IEnumerable<KeyStationList> KeyStationSetList
        {
            get { return new Bentley.RalmeNo.SDK.KeyStationListEnumerable(_GetKeyStationLists()); }
        }

        internal unsafe Bentley.RalmeNo.SDK.KeyStationListCollectionBase _GetKeyStationLists()
        {
            Bentley.RalmeNo.SDK.KeyStationListCollectionBase r = new KeyStationListAdaptor(Module1.Alignment_GetKeyStationLists(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }
    }
}
