using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>   Provides a manner of handling the selection set. </summary>
    public interface ISelectionSetManager
    {
        /// <summary>
        /// Gets a value indicating whether this object is active.
        /// </summary>
        /// <value>
        /// true if this object is active, false if not.
        /// </value>
        bool IsActive { get; }

        /// <summary>   Gets a count of selected objects. </summary>
        /// <value> Number of selected items. </value>
        int NumSelected { get; }

        /// <summary>   Gets the object =. </summary>
        /// <param name="index">    Zero-based index of the object. </param>
        /// <returns>   The object. </returns>
        ObjectKey GetObject(int index);

        /// <summary>   Empty all. </summary>
        void EmptyAll();

        /// <summary>   Adds an object. </summary>
        /// <param name="objectKey">    The object key. </param>
        void AddObject(ObjectKey objectKey);

        /// <summary>   Adds an element. </summary>
        /// <param name="element">  The element. </param>
        void AddElement(Element element);

        /// <summary>   Removes the object described by objectKey. </summary>
        /// <param name="objectKey">    The object key. </param>
        void RemoveObject(ObjectKey objectKey);

        /// <summary>   Removes the element described by element. </summary>
        /// <param name="element">  The element. </param>
        void RemoveElement(Element element);

        /// <summary>
        /// takes a database Query and returns a list of ObjectKeys that pass the selection Criteria.
        /// </summary>
        /// <param name="criteria">     The selection criteria. </param>
        /// <returns>   The matching ObjectKeys. </returns>
        IEnumerable<ObjectKey> GetMatchingObjects(ObjectSelectionCriteria criteria);

        /// <summary>
        /// Membership test by key. GetObject takes zero-based indexes, so a manual scan runs from
        /// zero to NumSelected minus one; this call avoids that scan when only membership matters.
        /// Keys leave the set through RemoveObject and elements through RemoveElement.
        /// </summary>
        bool Contains(ObjectKey key);
    }
}
