/*
 * Abstract datum whose current rule is the first affecting rule; it counts as constrained whenever
 * such a rule exists.
 */
using System;
using System.ComponentModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Application;
using Bentley.RalmeNo.Graphics;
using System.Xml.Serialization;
using Bentley.DgnPlatformNET.Elements;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using Bentley.ECSystem3;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema.CustomAttribute;
using Bentley.ECObjects.XML;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Data;


namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// An abstract representation of a datum.
    /// </summary>
    [Serializable]
    public abstract class Parameter : Entity
    {
        [Description("The current rule applied to the value.")]
        [Category("RalmeNo")]
        virtual public IRule Rule
        {
            get
            {
                // Only the first rule yielded is returned and later ones are ignored; an empty
                // enumeration gives null.
                var itr = this.AllAffectingRules.GetEnumerator();

                if (itr.MoveNext())
                    return itr.Current;

                return null;
            }
        }

        [Browsable(false)]
        public bool IsConstrained
        {
            // Re-enumerates the affecting rules on every read, because it goes through Rule.
            get { return this.Rule != null; }
        }
    }
}
