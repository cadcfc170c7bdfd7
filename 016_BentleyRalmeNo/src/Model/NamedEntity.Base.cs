using System.ComponentModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Application;
using Bentley.DgnPlatformNET.Elements;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using Bentley.ECSystem3;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema.CustomAttribute;
using Bentley.ECObjects.XML;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// An interface that represents a named entity.
    /// </summary>
    /// <remarks>
    /// NamedEntities aren't the source of the name, the named struct
    /// houses all aspects of the name within the NamedEntity.
    /// </remarks>
    public partial interface INamedEntity
    {
        NamedEntitySet NamedEntitySet { get; } 
    }

    /// <summary>
    /// This class is an Entity that has a name.
    /// </summary>
    /// <remarks>
    /// Users that derive from this call must note that while reading NamedEntities
    /// from Civil files. Users cannot assume that the Name is available in the constructor.
    /// If your object MAY BE BOUND to a Civil file, then you cannot assume that a NamedEntity
    /// (PI, TransitionType, FeatureDefinition, CrossSection, ...) can assume the name is known
    /// at constructor time. It is ONLY known when InitializeName() is called. For objects
    /// NOT bound to a Civil file, the Getter can work all the time.
    /// </remarks>
    public abstract class NamedEntity : Entity, INamedEntity
    {
        protected NamedEntity() : base() { }

        /// <summary>
        /// Set by the owning set; a new holder references nothing, so an unattached entity has no
        /// set.
        /// </summary>
        internal IObjectHolder NamedEntitySetHolder { get; set; } = new ObjectHolder();

        [Description("The name of the object."),
        Category("RalmeNo")]
        public string Name
        {
            get
            {
                return this.GetName();
            }
        }

        [Description("Indicates whether this NamedEntity is named or not. Use to optimize processing and prevent errors."),
        Category("RalmeNo")]
        public bool IsNamed { get { return this.GetIsNamed(); } }

        /// <summary>
        /// Named only when the entity sits in a set that has at least one member; an empty set or
        /// no set gives false.
        /// </summary>
        virtual protected bool GetIsNamed()
        {
            if (this.NamedEntitySet != null && this.NamedEntitySet.Count > 0)
                return true;

            return false;
        }

        /// <summary>
        /// The cast throws if the holder references an object that is not a NamedEntitySet.
        /// </summary>
        virtual protected NamedEntitySet GetNamedEntitySet()
        {
            return (NamedEntitySet)NamedEntitySetHolder.ObjectReference;
        }

        /// <summary>
        /// The name comes from the holder, not from the set, so it can be read even when the set is
        /// not loaded.
        /// </summary>
        virtual protected string GetName()
        {
            return NamedEntitySetHolder.Name;
        }

        /// <summary>
        /// The NamedEntitySet in which this entity is currently belonging to.
        /// It might return <c>null</c> if this is an embedded (i.e. not in a set)
        /// </summary>
        [Browsable(false)]
        public NamedEntitySet NamedEntitySet { get { return this.GetNamedEntitySet(); } }
    }
}
