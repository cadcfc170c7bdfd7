/*
 * Evaluates a two-operand expression node once, inside its constructor. It reads the evaluation
 * types of the two child OpCodes and picks a branch by token type and operand-type pair. Operands
 * typed as strings that parse as numbers are rewritten in place to doubles, and the result goes
 * into the inherited m_Value, with m_Type set to number or boolean. The private helpers read the
 * children's Value directly, so each branch must finish its coercion writes before it calls one.
 * Type combinations that no branch matches leave m_Value and m_Type as the base constructor left
 * them.
 */
using System;
using System.Globalization;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// For OpCodes that have two inputs.
    /// </summary>
    public class OpCodeBinary : OpCode
    {
        /// <summary>
        /// Left operand. For the single-argument function tokens this operand must report
        /// FunctionType to select a branch, and those helpers never read its value. For percent it
        /// is the only operand that enters the result. For log it is the value and m_Param2 is the
        /// base.
        /// </summary>
        OpCode m_Param1;
        /// <summary>
        /// Right operand. It is the argument of every single-argument function, the divisor, the
        /// exponent, the log base and the digit count for round. Coercion branches may replace its
        /// Value with a parsed double.
        /// </summary>
        OpCode m_Param2;

        /// <summary>
        /// The result is computed here, once, from the children's current values, and nothing in
        /// this class recomputes it later. The tokenizer is used only by the and/or case, which
        /// passes it to OpCode.Convert. The type argument selects the operation, and the switch has
        /// no default, so a token type not listed here leaves the node unevaluated.
        /// </summary>
        public OpCodeBinary(Tokenizer tokenizer, OpCode param1, Enums.eTokenType type, OpCode param2) : base()
        {
            // The operands are stored before the switch because every helper reads m_Param1 and
            // m_Param2 rather than taking arguments.
            m_Param1 = param1;
            m_Param2 = param2;

            // Parameter 1
            Enums.eEvalType par1_eval = m_Param1.EvaluationType;
            
            // Parameter 2
            Enums.eEvalType par2_eval = m_Param2.EvaluationType;

            // Each case tests the operand-type pairs in order, and the first match wins. A string
            // operand is accepted only when TestNumericalString succeeds on it. For example,
            // "12.5" qualifies, "abc" does not, and "1e3" does not either, because
            // NumberStyles.Number allows no exponent.
            switch (type)
            {
                // function_abs
                case Enums.eTokenType.function_abs:
                    // This is the pattern used by every single-argument function below: the first
                    // operand must be FunctionType, and the second is either already a number or a
                    // numeric string that gets parsed first. The helper then applies the math
                    // function to m_Param2 alone, so abs of -4 yields 4.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_ABS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        // The string is replaced by a boxed double because the helpers unbox with
                        // (double), and unboxing a string as double throws InvalidCastException.
                        // InvariantCulture makes "2.5" parse as two and a half whatever the
                        // machine's culture is. This writes into the child OpCode, so the child
                        // holds the parsed double from now on.
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_ABS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    // No branch matched is not an error: the case simply exits, leaving m_Value
                    // and m_Type untouched.
                    break;

                // function_acos
                case Enums.eTokenType.function_acos:
                    // Math.Acos returns radians and gives NaN for arguments outside -1 to 1. For
                    // example, acos of 1 is 0 and acos of 2 is NaN, not an exception.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_ACOS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_ACOS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_asin
                case Enums.eTokenType.function_asin:
                    // Math.Asin also works in radians and returns NaN outside -1 to 1. For
                    // example, asin of 1 is about 1.5708.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_ASIN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_ASIN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_atan
                case Enums.eTokenType.function_atan:
                    // Math.Atan accepts any double and returns radians between about -1.5708 and
                    // 1.5708. For example, atan of 1 is about 0.7854.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_ATAN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_ATAN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_ceiling
                case Enums.eTokenType.function_ceiling:
                    // Ceiling rounds toward positive infinity: 2.1 becomes 3 and -2.5 becomes -2.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_CEILING_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_CEILING_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_cos
                case Enums.eTokenType.function_cos:
                    // The argument is taken as radians, so cos of 0 is 1 and cos of 3.14159 is
                    // close to -1.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_COS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_COS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_cosh
                case Enums.eTokenType.function_cosh:
                    // Hyperbolic cosine. Cosh of 0 is 1, and large arguments overflow to positive
                    // infinity rather than throwing.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_COSH_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_COSH_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // operator_div
                case Enums.eTokenType.operator_div:
                    // Division accepts more pairs than the functions do. Either side may be a
                    // number or a numeric string, and a FunctionType first operand with a numeric
                    // string second is also listed. Division by zero follows double arithmetic, so
                    // 1 / 0 yields positive infinity and 0 / 0 yields NaN, with no exception.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_DIV_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_DIV_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        // Only the left side is parsed here because the right side is already a
                        // number. For example, "6" / 3 becomes 6.0 / 3.0 = 2.
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_DIV_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        // Both sides are parsed before the helper runs, so "9" / "4" yields 2.25
                        // rather than any string result.
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_DIV_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_DIV_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_floor
                case Enums.eTokenType.function_floor:
                    // Floor rounds toward negative infinity: 2.9 becomes 2 and -2.5 becomes -3.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_FLOOR_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_FLOOR_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_log
                case Enums.eTokenType.function_log:
                    // Log has two forms. With a FunctionType first operand it is the natural log
                    // of m_Param2, so log of 1 is 0. With a number first it is the log of m_Param1
                    // in base m_Param2.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_LOG_NUM();
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LOG_NUM();
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        // Math.Log(value, base) is used with m_Param1 as the value and m_Param2 as
                        // the base, so 8 log 2 yields 3. A base of 1 or a non-positive value gives
                        // NaN or an infinity rather than an exception.
                        m_Value = NUM_LOGBASE_NUM();
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LOGBASE_NUM();
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        // Both numeric strings are parsed before the base-log helper runs, so
                        // "100" with "10" yields 2.
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LOGBASE_NUM();
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LOGBASE_NUM();
                    }
                    // The type is set after the whole if-chain, so it becomes NumberType whichever
                    // branch ran, including when none did and m_Value was not assigned in this
                    // case.
                    m_Type = Enums.eEvalType.NumberType;
                    break;

                // function_log10
                case Enums.eTokenType.function_log10:
                    // Base-10 log of m_Param2: 1000 yields 3, 0 yields negative infinity and a
                    // negative input yields NaN.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_LOG10_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LOG10_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_max
                case Enums.eTokenType.function_max:
                    // Max and min need the first operand to be an actual number. Only the second
                    // may be a numeric string. For example, max of 3 and "7" parses the 7 and
                    // yields 7.0.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_MAX_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MAX_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_min
                case Enums.eTokenType.function_min:
                    // Math.Min returns NaN if either operand is NaN, and otherwise the smaller
                    // value, so min of -1 and 4 yields -1.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_MIN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MIN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;   

                // function_round
                case Enums.eTokenType.function_round:
                    // In the number-number branch, m_Param1 is the value and m_Param2 the digit
                    // count. For example, round of 2.456 with 2 yields 2.46. The helper rounds
                    // midpoints to even, so 2.5 with 0 yields 2 and 3.5 with 0 yields 4.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_ROUND_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_ROUND_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
                
                // function_sin
                case Enums.eTokenType.function_sin:
                    // Sine of m_Param2 in radians: sin of 0 is 0 and sin of 1.5708 is close to 1.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_SIN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_SIN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_sinh
                case Enums.eTokenType.function_sinh:
                    // Hyperbolic sine: sinh of 0 is 0, and large magnitudes overflow to positive
                    // or negative infinity.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_SINH_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_SINH_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
                
                // function_sqrt
                case Enums.eTokenType.function_sqrt:
                    // Square root of m_Param2: 9 yields 3 and any negative input yields NaN rather
                    // than throwing.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_SQRT_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_SQRT_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
              
                // function_tan
                case Enums.eTokenType.function_tan:
                    // Tangent in radians. Near odd multiples of 1.5708 the result grows very
                    // large, but it never becomes an exception.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_TAN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_TAN_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // function_tanh
                case Enums.eTokenType.function_tanh:
                    // Hyperbolic tangent stays strictly between -1 and 1 for finite input, so tanh
                    // of 0 is 0.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_TANH_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_TANH_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
               
                // function_truncate
                case Enums.eTokenType.function_truncate:
                    // Truncate drops the fraction toward zero: 2.7 becomes 2 and -2.7 becomes -2,
                    // unlike floor.
                    if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_TRUNCATE_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.FunctionType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_TRUNCATE_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
                
                // operator_and, operator_or
                case Enums.eTokenType.operator_and:
                // And and or do not test operand types. Both operands are first passed to
                // OpCode.Convert for BooleanType, and the helpers then unbox Value as bool, so
                // each child's Value must be a boxed bool after conversion.
                case Enums.eTokenType.operator_or:
                    // Convert both to bools
                    OpCode.Convert(tokenizer, m_Param1, Enums.eEvalType.BooleanType);
                    OpCode.Convert(tokenizer, m_Param2, Enums.eEvalType.BooleanType);
                    // The shared case is split again on the token type so that one conversion path
                    // serves both operators.
                    if (type == Enums.eTokenType.operator_or)
                        m_Value = BOOL_OR_BOOL();
                    else if (type == Enums.eTokenType.operator_and)
                        m_Value = BOOL_AND_BOOL();
                    else
                        return;
                    // The result type is boolean for both operators, set once after the choice.
                    m_Type = Enums.eEvalType.BooleanType;
                    break;
                
                // operator_eq, operator_deq
                case Enums.eTokenType.operator_eq:
                // The eq and deq tokens are evaluated identically. Two numbers compare
                // numerically, two strings compare as text, and a number paired with a numeric
                // string compares numerically after parsing. Anything else falls through to a text
                // comparison.
                case Enums.eTokenType.operator_deq:
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_EQ_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && par2_eval == Enums.eEvalType.StringType)
                    {
                        // Two string operands are compared as text even when both are numeric, so
                        // "1.0" eq "1" is false while 1.0 eq "1" is true.
                        m_Value = STR_EQ_STR();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        // The numeric string on the right is parsed so that the comparison is
                        // numeric: 5 eq "5.0" yields true.
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_EQ_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_EQ_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else
                    {
                        // In the fallback, both Values are replaced by their ToString forms before
                        // comparing. For example, a boolean true against the string "True" yields
                        // true, while 5 against "abc" yields false. The children keep these string
                        // values afterwards.
                        m_Param1.Value = m_Param1.Value.ToString();
                        m_Param2.Value = m_Param2.Value.ToString();
                        m_Value = STR_EQ_STR();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
                
                // operator_ge
                case Enums.eTokenType.operator_ge:
                    // Ordering comparisons accept the same four pairs as the arithmetic operators:
                    // number or numeric string on each side. For example, "10" ge 9 parses the 10
                    // and yields true. Two non-numeric strings match no branch, so no ordering by
                    // text exists.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_GE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_GE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_GE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_GE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
                
                // operator_gt
                case Enums.eTokenType.operator_gt:
                    // Strictly greater, on doubles. Any comparison involving NaN yields false.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_GT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_GT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_GT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_GT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
                
                // operator_le
                case Enums.eTokenType.operator_le:
                    // Less than or equal, on doubles after the same coercions. For example, "3" le
                    // "3.0" yields true because both are parsed.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_LE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
               
                // operator_lt
                case Enums.eTokenType.operator_lt:
                    // Strictly less, on doubles. For example, -1 lt "0" parses the right side and
                    // yields true.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_LT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_LT_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
               
                // operator_ne
                case Enums.eTokenType.operator_ne:
                    // Not-equal mirrors eq in its number and string pairs, but it has no text
                    // fallback. So a number against a non-numeric string, or any boolean operand,
                    // leaves the node unevaluated.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_NE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && par2_eval == Enums.eEvalType.StringType)
                    {
                        // Two strings are compared as text, so "1" ne "1.0" yields true.
                        m_Value = STR_NE_STR();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_NE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_NE_NUM();
                        m_Type = Enums.eEvalType.BooleanType;
                    }
                    break;
                
                // operator_minus
                case Enums.eTokenType.operator_minus:
                    // Subtraction after coercion: "10" minus 4 yields 6.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_MINUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MINUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MINUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MINUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
                
                // operator_mod
                case Enums.eTokenType.operator_mod:
                    // Remainder after coercion, with the sign following the dividend, as the
                    // helper computes it.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_MOD_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MOD_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MOD_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MOD_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
               
                // operator_mul
                case Enums.eTokenType.operator_mul:
                    // Multiplication after coercion: "2.5" times "4" yields 10.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_MUL_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MUL_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MUL_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_MUL_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // operator_percent
                case Enums.eTokenType.operator_percent:
                    // Percent takes the same operand pairs as the other arithmetic operators, but
                    // only m_Param1 enters the result. The right operand is still checked and may
                    // be parsed.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_PERCENT_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_PERCENT_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_PERCENT_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_PERCENT_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
                
                // operator_plus
                case Enums.eTokenType.operator_plus:
                    // Addition is numeric only. Two non-numeric strings match no branch and are
                    // not concatenated, so "a" plus "b" leaves the node unevaluated.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_PLUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_PLUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_PLUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_PLUS_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;

                // operator_power
                case Enums.eTokenType.operator_power:
                    // Power with m_Param1 as the base and m_Param2 as the exponent. For example, 2
                    // power 10 yields 1024.
                    if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Value = NUM_POWER_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.NumberType && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_POWER_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.NumberType)
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_POWER_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    else if (par1_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param1) && par2_eval == Enums.eEvalType.StringType && TestNumericalString(m_Param2))
                    {
                        m_Param1.Value = double.Parse(m_Param1.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Param2.Value = double.Parse(m_Param2.Value.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        m_Value = NUM_POWER_NUM();
                        m_Type = Enums.eEvalType.NumberType;
                    }
                    break;
            }
        }
        
        /// <summary>
        /// Test if argument given is a numerical string, i.e. can be converted to a number
        /// </summary>
        /// <param name="stringParam"></param>
        /// <returns></returns>
        private bool TestNumericalString(OpCode stringParam)
        {
            // The parsed value is discarded. This method only answers whether the later
            // double.Parse calls will succeed on the same text.
            double var;
            // The text comes from Value.ToString, so Value must not be null. NumberStyles.Number
            // allows surrounding whitespace, a leading or trailing sign, a decimal point and
            // thousands separators, so " -1,000.5 " qualifies. Exponents, currency symbols and
            // hexadecimal do not.
            if (Double.TryParse(stringParam.Value.ToString(), NumberStyles.Number, CultureInfo.InvariantCulture, out var))
                return true;
            else
                return false;
        }
        
        /// <summary>
        /// The boolean helpers unbox both Values as bool and throw InvalidCastException otherwise,
        /// which is why the and/or case converts its operands first.
        /// </summary>
        private object BOOL_AND_BOOL() { return ((bool)m_Param1.Value && (bool)m_Param2.Value); }
        private object BOOL_OR_BOOL() { return ((bool)m_Param1.Value || (bool)m_Param2.Value); }
        /// <summary>
        /// Exclusive or: true only when exactly one operand is true.
        /// </summary>
        private object BOOL_XOR_BOOL() { return ((bool)m_Param1.Value ^ (bool)m_Param2.Value); }

        /// <summary>
        /// The numeric comparisons unbox both Values as double, and equality is exact, so 0.1 plus
        /// 0.2 compared with 0.3 yields false.
        /// </summary>
        private object NUM_EQ_NUM() { return ((double)m_Param1.Value == (double)m_Param2.Value); }
        private object NUM_GE_NUM() { return ((double)m_Param1.Value >= (double)m_Param2.Value); }
        private object NUM_GT_NUM() { return ((double)m_Param1.Value > (double)m_Param2.Value); }
        private object NUM_LE_NUM() { return ((double)m_Param1.Value <= (double)m_Param2.Value); }
        private object NUM_LT_NUM() { return ((double)m_Param1.Value < (double)m_Param2.Value); }
        private object NUM_NE_NUM() { return ((double)m_Param1.Value != (double)m_Param2.Value); }        
        /// <summary>
        /// string.Equals compares ordinally and case-sensitively, so "abc" against "ABC" yields
        /// false.
        /// </summary>
        private object STR_EQ_STR() { return string.Equals(m_Param1.Value.ToString(), m_Param2.Value.ToString()); }
        /// <summary>
        /// This is the exact negation of STR_EQ_STR on the same ToString forms.
        /// </summary>
        private object STR_NE_STR() { return !string.Equals(m_Param1.Value.ToString(), m_Param2.Value.ToString()); }
                
        /// <summary>
        /// The single-argument trigonometric helpers read only m_Param2, and all of them work in
        /// radians.
        /// </summary>
        private object NUM_ASIN_NUM() { return (Math.Asin((double)m_Param2.Value)); }
        private object NUM_SIN_NUM() { return (Math.Sin((double)m_Param2.Value)); }
        private object NUM_SINH_NUM() { return (Math.Sinh((double)m_Param2.Value)); }

        /// <summary>
        /// The cosine family also reads only m_Param2. Acos yields NaN outside -1 to 1.
        /// </summary>
        private object NUM_ACOS_NUM() { return (Math.Acos((double)m_Param2.Value)); }
        private object NUM_COS_NUM() { return (Math.Cos((double)m_Param2.Value)); }
        private object NUM_COSH_NUM() { return (Math.Cosh((double)m_Param2.Value)); }

        /// <summary>
        /// The tangent family reads only m_Param2. Atan and tanh stay bounded, while tan does not.
        /// </summary>
        private object NUM_ATAN_NUM() { return (Math.Atan((double)m_Param2.Value)); }
        private object NUM_TAN_NUM() { return (Math.Tan((double)m_Param2.Value)); }
        private object NUM_TANH_NUM() { return (Math.Tanh((double)m_Param2.Value)); }

        /// <summary>
        /// The rounding-style helpers from abs to truncate read only m_Param2. Those that combine
        /// both operands, from div onward, unbox both as double.
        /// </summary>
        private object NUM_ABS_NUM() { return (Math.Abs((double)m_Param2.Value)); }
        private object NUM_CEILING_NUM() { return (Math.Ceiling((double)m_Param2.Value)); }
        /// <summary>
        /// Division uses double semantics, so a zero divisor gives an infinity or NaN rather than
        /// an exception.
        /// </summary>
        private object NUM_DIV_NUM() { return (double)m_Param1.Value / (double)m_Param2.Value; }
        private object NUM_FLOOR_NUM() { return (Math.Floor((double)m_Param2.Value)); }
        /// <summary>
        /// Natural log: 0 yields negative infinity and negative input yields NaN.
        /// </summary>
        private object NUM_LOG_NUM() { return (Math.Log((double)m_Param2.Value)); }
        /// <summary>
        /// Math.Log with two arguments treats the second as the base. For example, a value of 81
        /// with a base of 3 yields 4.
        /// </summary>
        private object NUM_LOGBASE_NUM() { return (Math.Log((double)m_Param1.Value, (double)m_Param2.Value)); }
        private object NUM_LOG10_NUM() { return (Math.Log10((double)m_Param2.Value)); }
        /// <summary>
        /// Max and min propagate NaN: if either operand is NaN the result is NaN.
        /// </summary>
        private object NUM_MAX_NUM() { return (Math.Max((double)m_Param1.Value, (double)m_Param2.Value)); }
        private object NUM_MIN_NUM() { return (Math.Min((double)m_Param1.Value, (double)m_Param2.Value)); }
        /// <summary>
        /// Subtraction is left minus right, with the operands in constructor order.
        /// </summary>
        private object NUM_MINUS_NUM() { return (double)m_Param1.Value - (double)m_Param2.Value; }
        /// <summary>
        /// Remainder computed as a - trunc(a / b) * b. For 7 and 3: 7 / 3 is about 2.333, truncated
        /// to 2, and 7 - 6 = 1. For -7 and 3 the result is -1. A zero divisor gives infinity times
        /// zero, so the result is NaN.
        /// </summary>
        private object NUM_MOD_NUM() { return (double)m_Param1.Value - Math.Truncate((double)m_Param1.Value / (double)m_Param2.Value) * (double)m_Param2.Value; }
        /// <summary>
        /// Multiplication of the two unboxed doubles.
        /// </summary>
        private object NUM_MUL_NUM() { return (double)m_Param1.Value * (double)m_Param2.Value; }
        /// <summary>
        /// Only the left operand is used: 50 yields 0.5 whatever m_Param2 holds.
        /// </summary>
        private object NUM_PERCENT_NUM() { return (double)m_Param1.Value / 100; }
        /// <summary>
        /// Addition of the two unboxed doubles, with no string concatenation path.
        /// </summary>
        private object NUM_PLUS_NUM() { return (double)m_Param1.Value + (double)m_Param2.Value; }
        /// <summary>
        /// Math.Pow follows double rules: a negative base with a fractional exponent, such as -8
        /// with 0.5, yields NaN.
        /// </summary>
        private object NUM_POWER_NUM() { return Math.Pow((double)m_Param1.Value, (double)m_Param2.Value); }
        /// <summary>
        /// The digit count is obtained by formatting m_Param2.Value as text and parsing it as an
        /// integer. A double 2 formats as "2" and works, but 2.5 formats as "2.5" and int.Parse
        /// throws FormatException. Math.Round also rejects counts outside 0 to 15 with
        /// ArgumentOutOfRangeException.
        /// </summary>
        private object NUM_ROUND_NUM() { return Math.Round((double)m_Param1.Value, int.Parse(m_Param2.Value.ToString())); }
        /// <summary>
        /// Sign of m_Param2 as an int: -3.2 yields -1, 0 yields 0 and a positive value yields 1.
        /// Math.Sign throws ArithmeticException for NaN.
        /// </summary>
        private object NUM_SIGN_NUM() { return Math.Sign((double)m_Param2.Value); }
        /// <summary>
        /// Square root of m_Param2, NaN for negative input.
        /// </summary>
        private object NUM_SQRT_NUM() { return Math.Sqrt((double)m_Param2.Value); }
        /// <summary>
        /// Truncation toward zero of m_Param2: -2.7 yields -2.
        /// </summary>
        private object NUM_TRUNCATE_NUM() { return Math.Truncate((double)m_Param2.Value); }
    }
}
