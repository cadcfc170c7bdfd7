using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Represents a Point in a Key Station List.  
    /// Value XorStation and PointValueYorOffset are per the station method.
    /// </summary>
    public class KeyStationPoint : Entity
        {
        /// <summary>
        /// Required default constructor - used by serialization
        /// </summary>
        private KeyStationPoint() { }

        /// <summary>
        /// Provides a new instance of a KeyStationPoint
        /// </summary>
        /// <returns></returns>
        internal static KeyStationPoint Create()
            {
            return new KeyStationPoint();
            }

        /// <summary>
        /// Creates and sets the fields of a new instance of a KeyStationPoint.
        /// </summary>
        /// <param name="pointValueXorStation">value of the station or Northing, per the method.
        /// </param>
        /// <param name="pointValueYorOffset">value of the offset or Easting, per the method.
        /// </param>
        /// <param name="description">a string descriptuon of the point.
        /// </param>
        /// <param name="method">Identifies the method used to set PointValueXOrStation and PointValueYOrOffset.  Currently either "StationOffset" or "NorthingEasting"
        /// </param>
        public KeyStationPoint(double pointValueXorStation, double pointValueYorOffset, string description, KeyStationMethod method)
            {
            // Sets only the method-dependent values; Station, Offset, Northing and Easting stay
            // zero until set.
            m_pointValueXorStation = pointValueXorStation;
            m_pointValueYorOffset = pointValueYorOffset;
            m_description = description;
            Method = method;
            }

        public enum KeyStationMethod
            {
            StationOffset,
            NorthingEasting
            }

        // Fields
        private IObjectHolder m_parentHolder = new ObjectHolder();
        /// <summary>
        /// Defaults to StationOffset for instances made without the full constructor.
        /// </summary>
        private OptionEntry<KeyStationMethod> m_method = new OptionEntry<KeyStationMethod>(KeyStationMethod.StationOffset);
        private Double m_pointValueXorStation;
        private Double m_pointValueYorOffset;
        private String m_description;
        private double m_station;
        private double m_offset;
        private double m_northing;
        private double m_easting;
        private int m_touchCount;

        public KeyStationMethod Method
            {
            get { return this.MethodEntry.Value; }
            set { this.MethodEntry.Value = value; }
            }

        internal OptionEntry<KeyStationMethod> MethodEntry
            {
            get { return m_method; }
            set { m_method = value; }
            }

        /// <summary>
        /// Holds the station under StationOffset and the northing under NorthingEasting.
        /// </summary>
        public Double PointXorStation
            {
            get { return m_pointValueXorStation; }
            set { m_pointValueXorStation = value; }
            }

        public Double PointYorOffset
            {
            get { return m_pointValueYorOffset; }
            set { m_pointValueYorOffset = value; }
            }

        public double Station
            {
            get { return m_station; }
            set { m_station = value; }
            }

        /// <summary>
        /// Offset is negative if on the right.
        /// </summary>
        public double Offset
            {
            get { return m_offset; }
            set { m_offset = value; }
            }

        public double Northing
            {
            get { return m_northing; }
            set { m_northing = value; }
            }

        public double Easting
            {
            get { return m_easting; }
            set { m_easting = value; }
            }

        public String Description
            {
            get { return m_description; }
            set { m_description = value; }
            }

        internal IObjectHolder ParentHolder
            {
            get { return m_parentHolder; }
            set { m_parentHolder = value; }
            }

        /// <summary>
        /// Null when the holder refers to nothing or to a non-list object.
        /// </summary>
        internal KeyStationListEntity KeyStationListEntity
            {
            get { return ParentHolder.ObjectReference as KeyStationListEntity; }
            }

        internal int TouchCount
            {
            get { return m_touchCount; }
            set { m_touchCount = value; }
            }

        /// <summary>
        /// Bumps a counter so the change tracker records the point as modified.
        /// </summary>
        internal void Touch()
            {
            m_touchCount = m_touchCount + 1;
            }
        }
    }
