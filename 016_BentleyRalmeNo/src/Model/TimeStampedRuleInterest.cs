/*
 * Extends a rule interest with a timestamp. The referenced entity's LastModified value is copied
 * into m_time when the interest is built from an entity or when its referenced object is set.
 * Otherwise the value stays 0 until Time is assigned.
 */
using System;
using Bentley.RalmeNo.Objects;
using DM = Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.Model
    {
    [System.Serializable]
    public class TimeStampedRuleInterest : RuleInterest
        {
        [DoNotCopy]
        private double m_time;

        protected TimeStampedRuleInterest() : base ()
            {
            m_time = 0;
            }

        /// <summary>
        /// Factory exposing the protected parameterless constructor, so the result carries time 0.
        /// </summary>
        internal static TimeStampedRuleInterest Create ()
            {
            return new TimeStampedRuleInterest ();
            }


        internal TimeStampedRuleInterest (int tag, DM.Entity entity, bool isTarget) : base (tag, entity, isTarget)
            {
            m_time = entity.LastModified;
            }

        internal TimeStampedRuleInterest (bool isTarget) : base (isTarget)
            {
            }

        protected TimeStampedRuleInterest (int tag) : base (tag, false)
            {
            }

        /// <summary>
        /// Builds a non-target interest with tag 0 for the given entity.
        /// </summary>
        internal TimeStampedRuleInterest (DM.Entity entity) : base (0, entity, false)
            {
            m_time = entity.LastModified;
            }


		internal double Time
            {
            get { return m_time; }
            set { m_time = value; }
            }

		protected override void SetReferencedObject (DM.Entity obj)
			{
			// Reads the time from obj itself, so rebinding to another entity replaces the earlier
			// snapshot.
			this.m_time = obj.LastModified; // first read time
			base.SetReferencedObject (obj);
			}

        internal override void DoNotInheritFromRuleInterestInAnOutsideAssembly ()
            {
            throw new NotImplementedException ();
            }
        }
    }
