/*
 * Builds the tree node for one object in the object space, identified by its key. The constructor
 * resolves the object once and caches its EC class, its name, its integrity report and its icon
 * index, and the display, color and tooltip methods read these cached values later. Children are
 * produced lazily: each relationship that currently has related objects becomes one
 * RelationShipNode, and that node lists the targets. The key text doubles as a fallback element
 * id, so the tooltip still works when no display path can be found.
 */
using System;
using static Bentley.RalmeNo.Objects.ECHelpers;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo;
using System.IO;
using Color = System.Drawing.Color;
using System.Reflection;
using Bentley.RalmeNo.CadSystem.Navigation;
using Bentley.DgnPlatformNET.Elements;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal abstract class BaseObjectNode : NavigationNode
    {
        /// <summary>
        /// Stored as KeyName for unresolved keys; DecodeKeyName compares against it to know that
        /// there is no id to decode.
        /// </summary>
        const string UnresolvedString = "Unresolved";

        /// <summary>
        /// Stays 0 unless tree images are shown and a navigation object with an icon is found for
        /// the object.
        /// </summary>
        int ImageIndex;
        /// <summary>
        /// Integrity report taken from the engine instance; it stays null for unresolved or
        /// undefined nodes, and GetForegroundColor then uses only the class check.
        /// </summary>
        ModelIntegrityReport m_report;

        private IECClass ECClass { get; set; }
        /// <summary>
        /// Set in the constructor to either the unresolved marker or the key's ToString text, which
        /// GetName and the decoded tooltip id read.
        /// </summary>
        private string KeyName { get; set; } = "";
        /// <summary>
        /// Holds the object's Name property when its type has a string one; otherwise it stays null
        /// and GetDisplayName adds no suffix.
        /// </summary>
        private string NamedName { get; set; }

        /// <summary>
        /// ObjectKey and KeyName are set for every node, but the object lookup, class, name, report
        /// and image are loaded only for resolved keys on nodes that are not undefined.
        /// </summary>
        public BaseObjectNode(RootNode rootNode, ObjectKey objkey, IObjectSpace objectSpace) :
            base(rootNode, objectSpace)
        {
            ObjectKey = objkey;
            if (objkey.IsUnresolved)
                KeyName = UnresolvedString;
            else
                KeyName = objkey.ToString();

            if (!IsUndefined)
            {
                if (!objkey.IsUnresolved)
                {
                    var obj = ObjectSpace.GetObject(ObjectKey);
                    ECClass = ObjectSpace.GetECClass(obj.GetType());
                    Bentley.RalmeNo.Objects.Engine.Instance inst = EngineObjectSpace.GetExistingInstance(obj);
                    NamedName = NamedObjectNameAccessor.Instance.GetNameIfNamed(obj);
                    m_report = inst.Report;
                    // The icon lookup is skipped when there is no control or images are hidden,
                    // which leaves ImageIndex at 0.
                    if (Parent.ParentControl != null && Parent.ParentControl.ShowTreeImages)
                    {
                        var navObj = ObjectHandlerManager.Instance.GetNavObject("", ObjectSpace, obj, null, 0x7fffffff);
                        if (navObj != null)
                            this.ImageIndex = Parent.ParentControl.GetImageID(navObj.IconName);
                    }
                }
            }
        }

        /// <summary>
        /// Reverses the order of the two-character pairs in a hex string and parses the result as
        /// base 16; for example "0A0B" becomes "0B0A", which is 2826.
        /// </summary>
        private static ulong DecodePepStringValue(string value)
        {
            var retString = "";
            for (int i = value.Length - 2; i >= 0; i -= 2)
                retString += value.Substring(i, 2);
            return Convert.ToUInt64(retString, 16);
        }
        /// <summary>
        /// Returns null for unresolved keys, which tells GetTooltipText to show only the display
        /// name.
        /// </summary>
        private string DecodeKeyName()
        {
            if (this.KeyName == UnresolvedString)
                return null;

            // Only the last eight characters of the key text are read, as four reversed byte
            // pairs.
            var EId = DecodePepStringValue(KeyName.Substring(KeyName.Length - 8));
            return string.Format(" :: eId {0}", EId);
        }
        /// <summary>
        /// Lazily created singleton that caches, for each runtime type, the reflected public Name
        /// property, so reflection runs once per type.
        /// </summary>
        class NamedObjectNameAccessor
        {
            static NamedObjectNameAccessor s_instance;
            private NamedObjectNameAccessor()
            {
            }

            public static NamedObjectNameAccessor Instance
            {
                get
                {
                    if (s_instance == null)
                        s_instance = new NamedObjectNameAccessor();

                    return s_instance;
                }
            }

            IDictionary<Type, PropertyInfo> m_nameAccessors = new Dictionary<Type, PropertyInfo>();

            public string GetNameIfNamed(object obj)
            {
                Type objType = obj.GetType();
                PropertyInfo pi;
                if (!m_nameAccessors.TryGetValue(objType, out pi))
                {
                    pi = objType.GetProperty("Name");
                    // A null PropertyInfo is cached too, so types without a Name property are not
                    // looked up again.
                    m_nameAccessors.Add(objType, pi);
                }

                if (null != pi)
                    return pi.GetValue(obj) as string;

                return null;
            }
        }

        internal ObjectKey ObjectKey { get; private set; }

        #region Navigation Presentation Members

        /// <summary>
        /// True as soon as one relationship of this object has a related object; undefined nodes
        /// never expand.
        /// </summary>
        public override bool CanHaveChildren()
        {
            if (IsUndefined)
                return false;

            DirectedRelationship[] list = EngineObjectSpace.GetAllRelationships(ObjectKey);
            foreach (DirectedRelationship relation in list)
            {
                if (EngineObjectSpace.GetRelatedObjectsWithUnresolved(ObjectKey, relation, true).Count > 0)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Yields at most one RelationShipNode per relationship, and only for relationships with at
        /// least one related object. The break stops after the first, so the related objects are
        /// listed by the relationship node and not here.
        /// </summary>
        public override IEnumerable<NavigationNode> GetChildren()
        {
            Bentley.RalmeNo.Objects.Engine.ObjectSpace engineObjectSpace = EngineObjectSpace;
            DirectedRelationship[] list = engineObjectSpace.GetAllRelationships(ObjectKey);

            foreach (DirectedRelationship relation in list)
            {
                ObjectSet relatedObjects =
                    engineObjectSpace.GetRelatedObjectsWithUnresolved(ObjectKey, relation, false);
                foreach (var obj in relatedObjects)
                {
                    // The node gets this object's key and the relationship, not the related
                    // object, and enumerates the targets itself.
                    yield return new RelationShipNode(ObjectSpace, ObjectKey, relation, Parent);

                    break;
                }

            }
        }


        public override ObjectKey GetKey()
        {
            return ObjectKey;
        }

        public override string GetName()
        {
            return KeyName;
        }

        /// <summary>
        /// Black when checking is off. With checking on, the color starts Green, becomes OrangeRed
        /// for an obsolete class, and a report status then overrides it; for example an obsolete
        /// class whose report says Warning ends up YellowGreen.
        /// </summary>
        public override Color GetForegroundColor()
        {
            System.Drawing.Color color = System.Drawing.Color.Black;
            if (Parent.ParentControl != null && Parent.ParentControl.ShowObjectChecking)
            {
                color = System.Drawing.Color.Green;// default if all ok
                if (this.ECClass != null && ECHelpers.IsClassObsolete(this.ECClass))
                    color = System.Drawing.Color.OrangeRed;
                if (m_report != null)
                {
                    if (m_report.Status == ModelIntegrityStatus.Corrupted)
                        color = System.Drawing.Color.Red;
                    if (m_report.Status == ModelIntegrityStatus.Obsolete)
                        color = System.Drawing.Color.OrangeRed;
                    if (m_report.Status == ModelIntegrityStatus.Warning)
                        color = System.Drawing.Color.YellowGreen;
                }
            }

            return color;
        }

        public override int GetImageIndex()
        {
            return this.ImageIndex;
        }

        #endregion

        public ModelIntegrityReport Report
        {
            get { return m_report; }
        }

        /// <summary>
        /// Joins the class name, an optional " // key" part when keys are shown, and " ::[Name]"
        /// when the object has a name, so a nameless unresolved node shows an empty class name.
        /// </summary>
        public override string GetDisplayName()
        {
            string name = this.ECClass != null ? ECClass.Name : string.Empty;
            if (Parent.ParentControl != null && Parent.ParentControl.ShowObjectKey)
            {
                name += " // " + this.KeyName;
            }
            if (!string.IsNullOrEmpty(NamedName))
            {
                name += " ::[" + NamedName + "]";
            }
            return name;
        }

        /// <summary>
        /// Prefers element details taken from the first display path of a fresh agenda that holds
        /// only this key. When there is no agenda factory, path or cursor element, it falls back to
        /// the display name plus the id decoded from the key text.
        /// </summary>
        public string GetTooltipText()
        {

            IObjectAgendaFactory objectAgendaFactory = ServiceManager.Instance.GetService<IObjectAgendaFactory>();
            IObjectAgenda agenda = null!= objectAgendaFactory ? objectAgendaFactory.GetNewObjectAgenda() : null;
            if (null != objectAgendaFactory)
            {
                agenda.Insert(this.ObjectKey);
                IDisplayPath unit = agenda.GetDisplayPath(0);

                if (unit != null)
                {
                    Element element = unit.CursorElement;
                    if (element != null)
                    {
                        string file = Path.GetFileName(element.DgnModel.GetDgnFile().GetFileName());
                        return string.Format("{0}\n{1} eId : {2}\nmodel : {3}\nfile : {4}",
                            GetDisplayName(), element.ElementType.ToString(), element.ElementId, element.DgnModel.ModelName, file);
                    }
                }
            }

            string decoded = DecodeKeyName();
            if (decoded == null)
                return GetDisplayName();

            return GetDisplayName() + "\n " + decoded;
        }

        public ObjectKey NodeObjectKey
        {
            get { return ObjectKey; }
        }

        /// <summary>
        /// Derived nodes override this to mark targets that could not be resolved; such nodes
        /// report no children.
        /// </summary>
        internal virtual bool IsUndefined
        {
            get { return false; }
        }
    }
}
