// Stand-in for the host's COM cell user attribute data (099_BraviLia): each block's bytes kept on the cell's element
// under "userattr:<id>" (base64, blocks in the order added).
using System;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class CellElementObject
    {
        public void AddUserAttributeData(int AttributeID, DataBlock Data)
        {
            string key = "userattr:" + AttributeID, stored;
            string block = Convert.ToBase64String(Data.Written());
            this.Data.Values[key] = this.Data.Values.TryGetValue(key, out stored) && stored.Length > 0 ? stored + ";" + block : block;
        }

        public DataBlock[] GetUserAttributeData(int AttributeID)
        {
            string stored;
            if (!this.Data.Values.TryGetValue("userattr:" + AttributeID, out stored) || stored.Length == 0)
                return null;
            return stored.Split(';').Select(b => new DataBlock(Convert.FromBase64String(b))).ToArray();
        }
    }
}
