using System;
using System.Linq;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Determines the range of models to scan for objects from .
	/// </summary>
    public class ModelScanningCriteria
    {
        internal enum ModelFilterType
        {
            RootModel,
            ActiveModel,
            AllModels
        }
        /// <summary>
        /// Starts as RootModel, the first enum member, so a new instance reports
        /// InConnectionRootModel until a setter runs.
        /// </summary>
        ModelFilterType m_modelFilterType;

        Bentley.GeometryNET.DRange3d m_range;
        bool m_useRange;

        /// <summary>
        /// -1 means no specific view. SetInActiveModel puts it back to -1.
        /// </summary>
        int m_viewNumber = -1;

        /// <summary>
        /// Use default criteria which is to get all objects in the active attachment.
        /// </summary>
        public ModelScanningCriteria() { }

        public bool UseRange
        {
            get { return m_useRange; }
        }

        internal ModelFilterType ModelFilter
        {
            get { return m_modelFilterType; }
        }

        /// <summary>
        /// Get whether scanning criteria is in top model from connection.
        /// </summary>
        public bool InActiveModel
        {
            get { return m_modelFilterType == ModelFilterType.ActiveModel; }
        }
        /// <summary>
        /// Get whether scanning criteria for scan all models.
        /// </summary>
        public bool ScanAllModels
        {
            get { return m_modelFilterType == ModelFilterType.AllModels; }
        }
        /// <summary>
        /// Get whether scanning criteria is the flat file model from connection.
        /// </summary>
        public bool InConnectionRootModel
        {
            get { return m_modelFilterType == ModelFilterType.RootModel; }
        }

        public Bentley.GeometryNET.DRange3d Range
        {
            get { return m_range; }
        }

        internal void SetInActiveModel()
        {
            m_modelFilterType = ModelFilterType.ActiveModel;
            m_viewNumber = -1;
        }

        public void SetScanAllModels()
        {
            // Unlike SetInActiveModel, this leaves the view number as it is.
            m_modelFilterType = ModelFilterType.AllModels;
        }

        public int SpecificViewNumber
        {
            get { return m_viewNumber; }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="low"></param>
        /// <param name="high"></param>
        public void AddRange(Bentley.GeometryNET.DPoint3d low, Bentley.GeometryNET.DPoint3d high)
        {
            // No shown member clears this flag, so once a range is added, UseRange stays true.
            // Range holds only the default value until then.
            m_useRange = true;
            // Both corners are stored as passed, without reordering or checking.
            m_range.Low = low;
            m_range.High = high;
        }

    }
}
