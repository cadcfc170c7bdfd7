/*
 * Holds the inputs for dropping a template along a stretch between a start and an end distance.
 * The template is named either as a TemplateDefinition object or as an XML fragment string, and
 * the two forms are kept mutually exclusive. Each constructor stores one form and sets the other
 * to null, and each setter clears the other field, so after any call at most one of them is
 * non-null. Interval, both transition minimums and the description start at zero or at the empty
 * string.
 */
using Bentley.RalmeNo.Geometry.SDK;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <doc_internal/>
    public class TemplateDropParameters
        {
        /// <summary>
        /// Fragment form: mTemplate starts null, so a null templateXmlFragment leaves both template
        /// fields null.
        /// </summary>
        public TemplateDropParameters(string templateXmlFragment, double startDistance,double endDistance)
            {
            mTemplate = null;
            mTemplateXmlFragment = templateXmlFragment;
            mStartDistanceAlong = startDistance;
            mEndDistanceAlong = endDistance;
            mInterval = 0.0;
            mMinStartTransition = 0.0;
            mMinStopTransition = 0.0;
            mStrDesription = "";
            }

        /// <summary>
        /// Object form, the mirror of the fragment constructor, with mTemplateXmlFragment starting
        /// null.
        /// </summary>
        public TemplateDropParameters(TemplateDefinition tmplate, double startDistance, double endDistance)
            {
            mTemplate = tmplate;
            mTemplateXmlFragment = null;
            mStartDistanceAlong = startDistance;
            mEndDistanceAlong = endDistance;
            mInterval = 0.0;
            mMinStartTransition = 0.0;
            mMinStopTransition = 0.0;
            mStrDesription = "";
            }

        public TemplateDefinition Template
           {
           get { return mTemplate; }
           // Assigning a template discards any stored fragment, even when the value assigned is
           // null.
           set
               {
               mTemplate = value;
               mTemplateXmlFragment = null;
               }
           }

        public string TemplateXmlFragment
            {
            get { return mTemplateXmlFragment; }
            // Assigning a fragment discards any stored template object, so Template reads null
            // afterwards.
            set
                {
                mTemplateXmlFragment = value;
                mTemplate = null;
                }
            }

        public double StartDistanceAlong
            {
            get { return mStartDistanceAlong; }
            set { mStartDistanceAlong = value; }
            }

        public double EndDistanceAlong
            {
            get { return mEndDistanceAlong; }
            set { mEndDistanceAlong = value; }
            }

        public double Interval
            {
            get { return mInterval; }
            set { mInterval = value; }
            }

        public double MinStartTransition
            {
            get { return mMinStartTransition; }
            set { mMinStartTransition = value; }
            }
        public double MinStopTransition
            {
            get { return mMinStopTransition; }
            set { mMinStopTransition = value; } 
            }

        public string Desription
            {
            get { return mStrDesription; }
            set { mStrDesription = value; }
            }

        /// <summary>
        /// These fields are reached only through the properties above, and nothing checks
        /// StartDistanceAlong against EndDistanceAlong.
        /// </summary>
        private TemplateDefinition mTemplate   ;
        private string mTemplateXmlFragment   ;
        private string mStrDesription         ;
        private double mStartDistanceAlong    ;
        private double mEndDistanceAlong      ;
        private double mInterval              ;
        private double mMinStartTransition    ;
        private double mMinStopTransition     ;

        }
    }
