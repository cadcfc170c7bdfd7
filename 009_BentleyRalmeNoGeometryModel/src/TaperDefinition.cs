/*
 * Describes a taper by two of its three related quantities (length, offset and ratio) and derives
 * the third on demand. Which two are stored depends on the constructor used. Each constructor
 * stores a definition method alongside two entries. The getters switch on that method to either
 * read an entry directly or compute from the other two, using length = offset × ratio. GetTaper
 * packs the length, the ratio and the end-offset flag into a geometry taper. CheckIntegrity logs
 * entries that are missing or whose types don't match the stored method.
 */
using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class TaperDefinition
        {
        #region Member

        /// <summary>
        /// Holds the length entry for LengthOffset and LengthRatio, but the signed offset entry for
        /// OffsetRatio; the getters cast it according to m_method.
        /// </summary>
        private Entry m_fisrtEntry;
        /// <summary>
        /// Holds the signed offset for LengthOffset, or the ratio for LengthRatio and OffsetRatio.
        /// </summary>
        private Entry m_secondEntry;
        /// <summary>
        /// Defaults to false, changes only through the setter, and is copied into the taper by
        /// GetTaper.
        /// </summary>
        private Boolean m_offsetRelativeToBaseElement;
        private TaperDefinitionMethod m_method = TaperDefinitionMethod.LengthOffset;

        #endregion







        #region Constructors

        public TaperDefinition ()
            {
            // Overrides the field initializer so an empty definition reports None; both entries
            // stay null, and every getter then falls through to 0.0.
            m_method = TaperDefinitionMethod.None;
            }

        public TaperDefinition (DistanceEntry lengthEntry, SignedDistanceEntry offsetEntry)
            {
            if (lengthEntry == null)
                {
                // Null inputs are replaced by zero-valued entries, so the getters' casts find an
                // entry of the expected type instead of null.
                m_fisrtEntry = new DistanceEntry (0.0);
                }
            else
                {
                m_fisrtEntry = lengthEntry;
                }

            if (offsetEntry == null)
                {
                m_secondEntry = new SignedDistanceEntry (0.0);
                }
            else
                {
                m_secondEntry = offsetEntry;
                }

            m_method = TaperDefinitionMethod.LengthOffset;
            }

        public TaperDefinition (DistanceEntry lengthEntry, RatioEntry ratioEntry)
            {
            if (lengthEntry == null)
                {
                m_fisrtEntry = new DistanceEntry (0.0);
                }
            else
                {
                m_fisrtEntry = lengthEntry;
                }

            if (ratioEntry == null)
                {
                // A missing ratio defaults to 1, which keeps the division in GetOffset away from
                // zero and makes offset equal length.
                m_secondEntry = new RatioEntry (new Ratio (1.0));
                }
            else
                {
                m_secondEntry = ratioEntry;
                }

            m_method = TaperDefinitionMethod.LengthRatio;
            }

        public TaperDefinition (SignedDistanceEntry offsetEntry, RatioEntry ratioEntry)
            {
            if (offsetEntry == null)
                {
                m_fisrtEntry = new SignedDistanceEntry (0.0);
                }
            else
                {
                m_fisrtEntry = offsetEntry;
                }

            if (ratioEntry == null)
                {
                m_secondEntry = new RatioEntry (new Ratio (1.0));
                }
            else
                {
                m_secondEntry = ratioEntry;
                }

            m_method = TaperDefinitionMethod.OffsetRatio;
            }

        #endregion






        #region Properties

        public TaperDefinitionMethod DefinitionMethod
            {
            get { return m_method; }
            }

        public Entry Entry1
            {
            get { return m_fisrtEntry; }
            }

        public Entry Entry2
            {
            get { return m_secondEntry; }
            }








        #endregion







        #region Public Methods

        public Double GetLength ()
            {
            if (m_method == TaperDefinitionMethod.LengthOffset || m_method == TaperDefinitionMethod.LengthRatio)
                {
                // Relies on Entry1 being a DistanceEntry for these two methods, as their
                // constructors ensure; another type would make the as cast yield null.
                return (m_fisrtEntry as DistanceEntry).Value;
                }
            else if (m_method == TaperDefinitionMethod.OffsetRatio)
                {
                Double offset = (m_fisrtEntry as SignedDistanceEntry).Value;
                Double ratio = (m_secondEntry as RatioEntry).Value.DecimalRatio;

                // Example: offset 2 with ratio 5 gives length 10.
                return offset * ratio;
                }
            return 0.0;
            }

        public Double GetOffset ()
            {
            if (m_method == TaperDefinitionMethod.OffsetRatio)
                {
                return (m_fisrtEntry as SignedDistanceEntry).Value;
                }
            else if (m_method == TaperDefinitionMethod.LengthOffset)
                {
                return (m_secondEntry as SignedDistanceEntry).Value;
                }
            else if (m_method == TaperDefinitionMethod.LengthRatio)
                {
                Double length = (m_fisrtEntry as DistanceEntry).Value;
                Double ratio = (m_secondEntry as RatioEntry).Value.DecimalRatio;

                // A zero ratio yields 0 rather than dividing by zero; otherwise, for example,
                // length 10 with ratio 5 gives offset 2.
                if (ratio == 0.0)
                    return 0.0;

                return length / ratio;
                }
            return 0.0;
            }

        public Double GetRatio ()
            {
            if (m_method == TaperDefinitionMethod.OffsetRatio || m_method == TaperDefinitionMethod.LengthRatio)
                {
                // Both ratio methods keep the RatioEntry in the second slot, so one branch serves
                // them both.
                return (m_secondEntry as RatioEntry).Value.DecimalRatio;
                }
            else if (m_method == TaperDefinitionMethod.LengthOffset)
                {
                Double offset = (m_secondEntry as SignedDistanceEntry).Value;
                Double length = (m_fisrtEntry as DistanceEntry).Value;

                // Example: length 10 with offset 2 gives ratio 5; a zero offset returns 0 instead
                // of dividing.
                if (offset != 0.0)
                    return length / offset;
                return 0.0;
                }
            return 0.0;
            }

        /// <summary>
        /// Reads the flag set by SetEndOffsetRelativeToBaseElemenOption; it is independent of the
        /// definition method and survives any constructor.
        /// </summary>
        public Boolean GetEndOffsetRelativeToBaseElemenOption ()
            {
            return m_offsetRelativeToBaseElement;
            }

        public void SetEndOffsetRelativeToBaseElemenOption (Boolean option)
            {
            m_offsetRelativeToBaseElement = option;
            }





        /// <summary>
        /// The offset itself isn't passed on; the taper receives length and ratio, each derived
        /// through the getters when the method doesn't store it, plus the end-offset flag. For None
        /// both values are 0.
        /// </summary>
        public LinearGeometry.ComplexConstructions.Taper GetTaper ()
            {
            LinearGeometry.ComplexConstructions.Taper returnValue = new LinearGeometry.ComplexConstructions.Taper ()
                {
                Length = this.GetLength (),
                AngleRatio = this.GetRatio (),
                EndOffsetRelativeToBaseElement = this.GetEndOffsetRelativeToBaseElemenOption ()
                };
            return returnValue;

            }




        #endregion






        internal void CheckIntegrity (ModelIntegrityReport report, BaseGeometricRule rule)
            {
            // A None definition has null entries by construction, so it is skipped entirely.
            if (this.DefinitionMethod != TaperDefinitionMethod.None)
                {
                if (this.Entry1 == null)
                    report.AddLog (true, this, " : Missing Entry1.");
                if (this.Entry2 == null)
                    report.AddLog (true, this, " : Missing Entry2.");

                // Each method's type checks mirror the constructor that produces it, so when no
                // log is added the getters' casts will find entries of the right type.
                if (this.DefinitionMethod == TaperDefinitionMethod.LengthOffset)
                    {
                    if (!(this.Entry1 is DistanceEntry))
                        report.AddLog (true, this, " : Entry1 isn't DistanceEntry.");
                    if (!(this.Entry2 is SignedDistanceEntry))
                        report.AddLog (true, this, " : Entry2 isn't SignedDistanceEntry.");
                    }
                else if (this.DefinitionMethod == TaperDefinitionMethod.LengthRatio)
                    {
                    if (!(this.Entry1 is DistanceEntry))
                        report.AddLog (true, this, " : Entry1 isn't DistanceEntry.");
                    if (!(this.Entry2 is RatioEntry))
                        report.AddLog (true, this, " : Entry2 isn't RatioEntry.");
                    }
                else if (this.DefinitionMethod == TaperDefinitionMethod.OffsetRatio)
                    {
                    if (!(this.Entry1 is SignedDistanceEntry))
                        report.AddLog (true, this, " : Entry1 isn't SignedDistanceEntry.");
                    if (!(this.Entry2 is RatioEntry))
                        report.AddLog (true, this, " : Entry2 isn't RatioEntry.");
                    }
                }
            if (report == null)
                throw new Exception ("The method or operation is not implemented.");
            }
        }
    }
