/*
 * Builds unary and conversion nodes for an expression parser, computing each node's result once,
 * in the constructor, from an operand that already holds its value. OpCodeUnary negates numbers or
 * numeric strings and inverts booleans. OpCodeConvert changes the operand's value to a requested
 * evaluation type and reports failures through the tokenizer.
 */
using System;
using System.Globalization;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// For OpCodes that have one input: the parser's unary minus and not.
    /// </summary>
    public class OpCodeUnary : OpCode
    {
        OpCode m_Param;

        public OpCodeUnary(OpCode param, Enums.eTokenType type) : base()
        {
            m_Param = param;
            double number;

            // An operator or operand type not handled below leaves m_Value and m_Type as the base
            // constructor set them.
            switch (type)
            {
                case Enums.eTokenType.operator_minus:
                    if (m_Param.EvaluationType == Enums.eEvalType.NumberType)
                    {
                        m_Value = -System.Convert.ToDouble(m_Param.Value, CultureInfo.InvariantCulture);
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (m_Param.EvaluationType == Enums.eEvalType.StringType && m_Param.Value != null &&
                        double.TryParse(m_Param.Value.ToString(), NumberStyles.Number, CultureInfo.InvariantCulture, out number))
                    {
                        // A string operand that parses as a number is negated and becomes a
                        // number, so "1,234.5" gives -1234.5. Text that fails to parse leaves the
                        // node untouched.
                        m_Value = -number;
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                case Enums.eTokenType.operator_not:
                    if (m_Param.EvaluationType == Enums.eEvalType.BooleanType)
                    {
                        m_Value = !(bool)m_Param.Value;
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
            }
        }
    }

    /// <summary>
    /// An OpCode giving another one's value as the type asked for (number, boolean or string).
    /// </summary>
    public class OpCodeConvert : OpCode
    {
        OpCode m_Param;

        public OpCodeConvert(Tokenizer tokenizer, OpCode param, Enums.eEvalType type) : base()
        {
            m_Param = param;
            try
            {
                // Conversions use the invariant culture, so "1.5" converts to 1.5 whatever the
                // machine's locale.
                switch (type)
                {
                    case Enums.eEvalType.NumberType:
                        m_Value = System.Convert.ToDouble(param.Value, CultureInfo.InvariantCulture);
                        break;
                    case Enums.eEvalType.BooleanType:
                        m_Value = System.Convert.ToBoolean(param.Value, CultureInfo.InvariantCulture);
                        break;
                    case Enums.eEvalType.StringType:
                        m_Value = System.Convert.ToString(param.Value, CultureInfo.InvariantCulture);
                        break;
                    default:
                        m_Value = param.Value;
                        break;
                }
                // Reached only when the conversion succeeded. After an exception, m_Type keeps its
                // prior value.
                m_Type = type;
            }
            catch (Exception ex)
            {
                tokenizer.RaiseError("Cannot convert " + param.EvaluationType + " to " + type, ex);
            }
        }
    }
}
