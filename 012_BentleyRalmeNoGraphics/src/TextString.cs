/*
 * Holds the data for one text draw: the string, origin, scale, rotation matrix, justification,
 * font number and a 3d flag. The 2d constructor leaves the matrix at identity. The 3d constructor
 * takes the matrix from the caller. Angle has no field of its own. It reads and writes m_matrix,
 * and only for text that is not 3d, so Angle and Matrix are two views of the same state.
 */
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Stores data for text drawing
    /// </summary>
    public class TextString
        {
        private bool m_is3d;
        private string m_text;
        private DPoint3d m_origin;
        private DPoint3d m_scale;
        /// <summary>
        /// Identity means unrotated text until Angle or Matrix is assigned.
        /// </summary>
        private DMatrix3d m_matrix = DMatrix3d.Identity;
        private TextJustification m_justification = TextJustification.NoJustfication;
        /// <summary>
        /// -1 is the value a new instance starts with when no font is assigned.
        /// </summary>
        private int m_fontNum = -1;

        /// <summary>
        /// 2d text constructor
        /// </summary>
        public TextString ( string text, DPoint3d origin, DPoint3d scale )
            {
            m_is3d = false;
            m_text = text;
            m_origin = origin;
            m_scale = scale;
            }

        /// <summary>
        /// 3d text constructor
        /// </summary>
        public TextString ( string text, DPoint3d origin, DMatrix3d rMatrix, DPoint3d scale, bool is3d = false )
            {
            // is3d defaults to false, so this overload still gives 2d Angle behaviour unless the
            // flag is passed.
            m_is3d = is3d;
            m_text = text;
            m_origin = origin;
            m_scale = scale;
            m_matrix = rMatrix;
            }

        /// <summary>
        /// Is the text string 3d
        /// </summary>
        public bool IsThreeD
            {
            get { return m_is3d; }
            set { m_is3d = value; }
            }

        /// <summary>
        /// text string
        /// </summary>
        public string Text
            {
            set { m_text = value; }
            get { return m_text; }
            }

        /// <summary>
        /// text placement
        /// </summary>
        public DPoint3d Origin
            {
            set { m_origin = value; }
            get { return m_origin; }
            }

        /// <summary>
        /// text scale
        /// </summary>
        public DPoint3d Scale
            {
            set { m_scale = value; }
            get { return m_scale; }
            }

        /// <summary>
        /// text angle
        /// </summary>
        public double Angle
            {
            set
                {
                // For 3d text the assignment is silently dropped and the matrix stays unchanged.
                if (!m_is3d)
                    {
                    // This replaces the whole matrix. Any scaling or tilt set earlier through
                    // Matrix is lost; only a rotation about Z remains.
                    m_matrix = DMatrix3d.Rotation (2, Bentley.GeometryNET.Angle.FromRadians (value));
                    }
                }
            get
                {
                if (!m_is3d)
                    {
                    // The matrix is split into X, Y and Z rotations plus scale, and only the Z
                    // angle is kept. For example, after Angle = 0.5 this reads back 0.5 radians.
                    m_matrix.IsXRotationYRotationZRotationScale (out var _, out var __, out Bentley.GeometryNET.Angle angleZ, out double _);
                    return angleZ.Radians;
                    }
                // otherwise...
                return 0.0;
                }
            }

        /// <summary>
        /// Matrix of the rotation
        /// </summary>
        public DMatrix3d Matrix
            {
            // Writes the same field that Angle uses, so the most recent of the two assignments
            // wins.
            set { m_matrix = value; }
            get { return m_matrix; }
            }

        /// <summary>
        /// text justification
        /// </summary>
        public TextJustification Justification
            {
            set { m_justification = value; }
            get { return m_justification; }
            }

        /// <summary>
        /// font number
        /// </summary>
        public int FontNum
            {
            set { m_fontNum = value; }
            get { return m_fontNum; }
            }
        }
    }
