namespace Bentley
    {
    namespace RalmeNo
        {
        namespace LinearGeometry
            {
            /// <summary>An optional parameter used to control how a curve will be stroked.
            /// </summary>
            public class StrokingByComponentParameter
                {
                /// <summary>
                /// Selects which of the remaining fields hold meaning; the constructor chosen sets
                /// it and nothing changes it afterwards.
                /// </summary>
                private StrokingMethod m_StrokingMethod;

                private double m_StepValue;    // Valid only if StrokingMethod == ByStep

                private double m_ChordValue;    // Valid only if StrokingMethod == ByChord

                private StrokingByStepMethod m_StrokingByStepMethod;    // Valid only if StrokingMethod == ByStep

                /** Constructor for a parameter specifying stroking by chord.
                 * @param chordValue The maximum difference between the curve and the chord used to stroke the curve. The units are the coordinate system working units.
                 */
                public StrokingByComponentParameter(double chordValue)
                    {
                    // Step value and step method stay at their defaults here, so the step getter
                    // returns zeros for a chord parameter.
                    m_StrokingMethod = StrokingMethod.ByChord;
                    m_ChordValue = chordValue;
                    }

                /** Constructor for a parameter specifying stroking by step size.
                 * @param stepValue The step size to use to stroke the curve.
                 * @param method Determines how the step size should be interpreted.
                 */
                public StrokingByComponentParameter(double stepValue, StrokingByStepMethod method)
                    {
                    // The chord value stays at zero here, so the chord getter returns zero for a
                    // step parameter rather than failing.
                    m_StrokingMethod = StrokingMethod.ByStep;
                    m_StepValue = stepValue;
                    m_StrokingByStepMethod = method;
                    }

                /** Gets the method to use to stroke the curve.
                 */
                public StrokingMethod StrokingMethod
                    {
                    // No setter is provided, so switching between chord and step means building a
                    // new parameter.
                    get
                        {
                        return m_StrokingMethod;
                        }
                    }

                /** Retrieves the parameters that would be passed to the constructor for a parameter to specify stroking by step size.
                 * @param[out] stepValue Contains the stroking step size.
                 * @param[out] method Contains the method to use to stroke the curve.
                 */
                public unsafe void GetStrokingByStepParameters(double* stepValue, StrokingByStepMethod* method)
                    {
                    *stepValue = m_StepValue;
                    *((int*)method) = (int)m_StrokingByStepMethod;
                    }

                /** Retrieves the parameters that would be passed to the constructor for a parameter to specify stroking by chord.
                 * @param[out] chordValue The maximum difference between the curve and the chord used to stroke the curve. The units are the coordinate system working units.
                 */
                public unsafe void GetStrokingByChordParameters(double* chordValue)
                    {
                    *chordValue = m_ChordValue;
                    }
                }
            }
        }
    }
