/*
 * Builds the tree node for one EC class. Expanding it scans all models for objects of the class's
 * CLR type and yields one ObjectNode per object. When object checking is on, its color comes from
 * the integrity status that the root node keeps per CLR type in its Dict, and an obsolete class is
 * colored as well.
 */
using static Bentley.RalmeNo.Objects.ECHelpers;
using Bentley.RalmeNo.Objects.Engine;
using System.Collections.Generic;
using Bentley.ECObjects.Schema;
using Color = System.Drawing.Color;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal class ClassNode : NavigationNode
    {
        IECClass m_ecClass;
        private string m_className = "";

        public ClassNode(IObjectSpace objectSpace, IECClass ecClass, RootNode myParent) :
            base(myParent, objectSpace)
        {
            m_ecClass = ecClass;
            m_className = ecClass.Name;
        }

        /// <summary>
        /// Always true, so a class with no objects still shows as expandable and just yields
        /// nothing.
        /// </summary>
        public override bool CanHaveChildren()
        {
            return true;
        }

        /// <summary>
        /// Objects are fetched only when the enumeration runs, so every expansion scans all models
        /// again.
        /// </summary>
        public override IEnumerable<NavigationNode> GetChildren()
        {
            ObjectTypeFilter typeFilter = new ObjectTypeFilter();
            typeFilter.AddType(ObjectSpace.GetCLRType(m_ecClass));

            ModelScanningCriteria criteria = new ModelScanningCriteria();
            criteria.SetScanAllModels();
            var objects = ObjectSpace.GetObjectSet(criteria, typeFilter);
            {
                foreach (var obj in objects)
                {             
                    ObjectKey key = ObjectSpace.GetObjectKey(obj);
                    yield return new ObjectNode(ObjectSpace, key, Parent);
                }

            }
        }

        public override string GetName()
        {
            return m_className;
        }

        public override string GetDisplayName()
        {
            return m_className;
        }

        /// <summary>
        /// Stays Black for a type that has no entry in the root's Dict. Otherwise Green is the
        /// default, OrangeRed marks an obsolete class, and the recorded status can then replace it:
        /// obsolete with OrangeRed, corrupted with Red, warnings with YellowGreen.
        /// </summary>
        public override Color GetForegroundColor()
        {
            System.Drawing.Color color = System.Drawing.Color.Black;
            if (Parent.ParentControl != null && Parent.ParentControl.ShowObjectChecking)
            {

                var type = ObjectSpace.GetCLRType(m_ecClass);
                if (Parent.Dict.ContainsKey(type))
                {
                    color = System.Drawing.Color.Green;// default if all ok

                    if (ECHelpers.IsClassObsolete(m_ecClass))
                        color = System.Drawing.Color.OrangeRed;//obsolete

                    if (Parent.Dict[type] == ClassNodeIntegrityStatus.AllAreObsolete)
                        color = System.Drawing.Color.OrangeRed;
                    else if (Parent.Dict[type] == ClassNodeIntegrityStatus.AtLeastOneIsObsolete)
                        color = System.Drawing.Color.OrangeRed;
                    else if (Parent.Dict[type] == ClassNodeIntegrityStatus.AllAreCorrupted)
                        color = System.Drawing.Color.Red;
                    else if (Parent.Dict[type] == ClassNodeIntegrityStatus.AtLeastOneIsCorrupted)
                        color = System.Drawing.Color.Red;
                    else if (Parent.Dict[type] == ClassNodeIntegrityStatus.AtLeastOneHasWarning)
                        color = System.Drawing.Color.YellowGreen;
                    else if (Parent.Dict[type] == ClassNodeIntegrityStatus.AllHaveWarning)
                        color = System.Drawing.Color.YellowGreen;
                }
            }
            return color;
        }

        public override int GetImageIndex()
        {
            return (int)NavigationNodeImageIndex.Class;
        }

        public IECClass ECClass
        {
            get { return m_ecClass; }
        }

    }
}
