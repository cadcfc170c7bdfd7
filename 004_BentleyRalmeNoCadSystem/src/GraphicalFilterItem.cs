using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Search criteria corresponding to graphical filter. Every item in 
    /// the List&lt;> is considered an "OR" and the lists applies "AND"
    /// between each item.
    /// </summary>
    public class GraphicalFilterItem
        {
        /// <summary>
        /// Lists are kept by reference exactly as passed, so later changes by the caller show
        /// through here. With the parameterless constructor every list stays null.
        /// </summary>
        private IList<ElementType> m_elementTypes;
        private IList<string> m_levels;
        private IList<uint> m_colors;
        private IList<string> m_lineStyles;
        private IList<uint> m_lineWeights;
        private IList<string> m_cellNames;
        private IList<TransparencyFilterItem> m_transparencies;
        private IList<string> m_templateNames;

        /// <summary>
        /// Carried unchanged; nothing in this class reads or interprets it.
        /// </summary>
        private object m_userData;


        /// <summary>
        /// GraphicalFilterItem constructor
        /// </summary>
        public GraphicalFilterItem ()
            {
            }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="elementTypes"></param>
        /// <param name="levels"></param>
        /// <param name="colors"></param>
        /// <param name="lineStyles"></param>
        /// <param name="lineWeights"></param>
        /// <param name="cellNames"></param>
        /// <param name="transparencies"></param>
        /// <param name="templateNames"></param>
        /// <param name="userData"></param>
        public GraphicalFilterItem (IList<ElementType> elementTypes = null,
                                    IList<string> levels = null,
                                    IList<uint> colors = null,
                                    IList<string> lineStyles = null,
                                    IList<uint> lineWeights = null,
                                    IList<string> cellNames = null,
                                    IList<TransparencyFilterItem> transparencies = null,
                                    IList<string> templateNames = null,
                                    object userData = null)
            {
            // `new GraphicalFilterItem()` binds to the parameterless constructor, because C#
            // prefers the candidate that needs no default arguments. This body therefore runs only
            // when at least one argument is supplied.
            m_elementTypes = elementTypes;
            m_levels = levels;
            m_colors = colors;
            m_lineStyles = lineStyles;
            m_lineWeights = lineWeights;
            m_cellNames = cellNames;
            m_transparencies = transparencies;
            m_templateNames = templateNames;
            m_userData = userData;
            }

        /// <summary>
        /// User data i.e. UInt64 pointer to ScanCriteria .NET instance.
        /// </summary>
        public object UserData
            {
            get
                {
                return m_userData;
                }
            set
                {
                m_userData = value;
                }
            }


        /// <summary>
        /// element type filter
        /// </summary>
        public IList<ElementType> ElementTypes
            {
            get
                {
                return m_elementTypes;
                }
            set
                {
                m_elementTypes = value;
                }
            }

        /// <summary>
        /// level name filter
        /// </summary>
        public IList<string> Levels
            {
            get
                {
                return m_levels;
                }
            set
                {
                m_levels = value;
                }
            }

        /// <summary>
        /// color index filter
        /// </summary>
        public IList<uint> Colors
            {
            get
                {
                return m_colors;
                }
            set
                {
                m_colors = value;
                }
            }

        /// <summary>
        /// lineStyle filter
        /// </summary>
        public IList<string> LineStyles
            {
            get
                {
                return m_lineStyles;
                }
            set
                {
                m_lineStyles = value;
                }
            }

        /// <summary>
        /// lineWeigh filter
        /// </summary>
        public IList<uint> LineWeights
            {
            get
                {
                return m_lineWeights;
                }
            set
                {
                m_lineWeights = value;
                }
            }

        /// <summary>
        /// transparency filter
        /// </summary>
        public IList<TransparencyFilterItem> Transparencies
            {
            get
                {
                return m_transparencies;
                }
            set
                {
                m_transparencies = value;
                }
            }

        /// <summary>
        /// Template name filter, For Element Template
        /// </summary>
        public IList<string> TemplateNames
            {
            get
                {
                return m_templateNames;
                }
            set
                {
                m_templateNames = value;
                }
            }

        /// <summary>
        /// cellName filter
        /// </summary>
        public IList<string> CellNames
            {
            get
                {
                return m_cellNames;
                }
            set
                {
                m_cellNames = value;
                }
            }

        /// <summary>
        /// whether ITriFilteredGraphicalFilterResultItem filter is provided ir not
        /// </summary>
        public virtual bool HasCustomGraphicalFilter
            {
            get
                {
                // The base class reports no custom filter. A subclass that supplies its own
                // matching overrides this together with DoesMatchCustomGraphicalFilter.
                return false;
                }
            }

        /// <summary>
        /// evaluate if the GraphicalFilterResultItem matches the TriFilteredGraphicalFilterResultItem filter;
        /// </summary>
        /// <param name="item"> the GraphicalFilterResultItem to be evaluate</param>
        /// <param name="userArg"> user data</param>
        /// <returns>1 if filter passes ,0 if filter not pass,-1 if filter is partially</returns>
        public virtual int DoesMatchCustomGraphicalFilter (IGraphicalFilterResultItem item, System.Object userArg)
            {
            // 0 is the documented "does not pass" code, so the base class never reports a pass or
            // a partial match.
            return 0;
            }
        }

    }
