using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.XML;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// An object snap shot is the key from which the ObjectPersistor works.
    /// </summary>
    public abstract class ObjectSnapShot
        {
        /// <summary>
        /// Returns true if the model of the passed in object no longer matches the contents of the snap shot.
        /// </summary>
        /// <param name="obj">object to test.</param>
        /// <returns>true if the model of the passed in object no longer matches the contents of the snap shot.</returns>
        public abstract bool IsDifferent (object obj);

        /// <summary>
        /// Returns true if the presentation portion for the object no longer matches the contents of the snap shot.  This means that
        /// the model portion still matches so the object graph itself is unmodified, but the presentation portion (the graphics) have
        /// changed
        /// </summary>
        /// <param name="obj">Object to query</param>
        /// <returns>true if the presentation portion for the object no longer matches the contents of the snap shot.</returns>
        public virtual bool IsDifferentForPresentationSynchronization (object obj)
            {
            return false;
            }

        /// <summary>
        /// Restores the model for the passed in object to the contents of this snap shot.
        /// </summary>
        /// <param name="obj">The object that should get the model content from the snap shot.</param>
        public abstract void RestoreObjectFrom (object obj);
        }

    /// <summary>
    /// A class that is used to keep track of other objects when persisting in case it needs something later.
    /// </summary>
    public abstract class PersistenceBag
        {
        }
    }
