/*
 * Abstract entity base that ties a data set to its civil model through an object holder.
 * CivilModel reads and writes the holder's reference, so replacing CivilModelHolder changes which
 * model that property returns.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;

using Bentley.DgnPlatformNET.DgnEC;
// Project include
using Bentley.RalmeNo.CadSystem;

namespace Bentley.RalmeNo.Model
{
    abstract public class DataSetModel: Entity
    {
        #region Associated Civil Model

        private IObjectHolder m_civilModelHolder = new ObjectHolder();
        internal IObjectHolder CivilModelHolder
        {
            get { return m_civilModelHolder; }
            set { m_civilModelHolder = value; }
        }

        public CivilModel CivilModel
        {
            // The cast expects the holder to contain a CivilModel.
            get { return (CivilModel)m_civilModelHolder.ObjectReference; }
            set { m_civilModelHolder.ObjectReference = value; }
        }
        #endregion
    }
}
