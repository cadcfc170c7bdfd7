namespace Bentley
    {
    namespace RalmeNo
        {
        namespace LinearGeometry
            {
            /// <summary> A pair of double values
            /// </summary>
            public class DoubleValuePair
                {
                /// Storage for the first of the pair of double values
                public double m_value1;

                /// Storage for the second of the pair of double values
                public double m_value2;

                /// <summary> Constructor for a pair of double values
                /// </summary>
                public DoubleValuePair(double val1, double val2)
                    {
                    // The fields are public, so the pair can be changed after construction even
                    // though the properties are read-only.
                    m_value1 = val1;
                    m_value2 = val2;
                    }

                /// <summary> Get the first of the pair of double values
                /// </summary>
                public double Value1
                    {
                    get
                        {
                        // Returns the public field directly, so a value written to the field shows
                        // up here.
                        return m_value1;
                        }
                    }

                /// <summary> Get the second of the pair of double values
                /// </summary>
                public double Value2
                    {
                    get
                        {
                        return m_value2;
                        }
                    }
                }
            }
        }
    }
