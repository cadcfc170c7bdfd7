/*
 * Turns an equation string into a tree of OpCode nodes by recursive descent with priority
 * climbing. Parse rewrites E+n and E-n exponents through ReplaceE, builds a Tokenizer on the
 * result, advances it with Next and asks ParseExpr for one expression that must reach end of
 * formula. ParseExpr reads an operand or prefix form, then folds in binary operators, postfix
 * percent and function calls whose priority is above the caller's. It recurses for right-hand
 * sides and, through ParseParameters, for function arguments. All methods share the current token
 * in m_Tokenizer and move it only through Next.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    class Parser
    {
        /// <summary>
        /// Replaced by every Parse call, and every helper reads the current token from it, so one
        /// instance cannot run two parses at once.
        /// </summary>
        public Tokenizer m_Tokenizer;
        public VariableTable m_varTable;
        /// <summary>
        /// Equation text after ReplaceE, quoted in the parameter-count error for one-argument
        /// functions.
        /// </summary>
        string m_eq = "";

        public Parser(VariableTable table)
        {
            m_varTable = table;
        }

        /// <summary>
        /// Returns the root OpCode of one whole equation or throws. A blank equation is refused,
        /// and so is leftover text such as a stray closing parenthesis in "1)": ParseExpr stops
        /// before it, the token is not end of formula, and "Empty expression." is thrown.
        /// </summary>
        public OpCode Parse(string equation)
        {
            // Exponents are rewritten before tokenizing, so the tokenizer sees "2E+2" as "2 *
            // 100".
            m_eq = ReplaceE(equation);
            if (equation.Trim() == "")
            {                
                throw new System.Exception("Equation cannot be an empty.");
            }
            m_Tokenizer = new Tokenizer(m_eq);
            Next();
            OpCode code = ParseExpr(null, Enums.ePriority.none);
            // A parse is accepted only when it produced a tree and consumed every token; both
            // failures raise the same message.
            if (TokenType() == Enums.eTokenType.end_of_formula)
            {
                if (code == null)
                {
                    throw new System.Exception("Empty expression.");                    
                }
                return code;
            }
            throw new System.Exception("Empty expression.");            
        }

        /// <summary>
        /// Parses one expression made of operators that rank above priority and returns its tree,
        /// leaving the first token of equal or lower priority for the caller. Because equal
        /// priority stops, chains fold left: for "8-3-2" the right side of the first minus is
        /// parsed at plusminus and returns 3 at the second minus, the loop builds 8-3, then takes
        /// 2, giving (8-3)-2.
        /// </summary>
        public OpCode ParseExpr(OpCode acc, Enums.ePriority priority)
        {
            OpCode codeLeft = null;
            OpCode codeRight = null;
            // The outer loop repeats only for a unary plus; every other path leaves through a
            // return or an exception.
            while (true)
            {
                switch (TokenType())
                {
                    case Enums.eTokenType.value_false:
                        codeLeft = new OpCodeImmediate(Enums.eEvalType.BooleanType, false);
                        Next();
                        goto endswitch;
                    case Enums.eTokenType.value_infinity:
                        codeLeft = new OpCodeImmediate(Enums.eEvalType.NumberType, double.PositiveInfinity);
                        Next();
                        goto endswitch;
                    // Numbers are read with the invariant culture, so the decimal separator is a
                    // dot; text that TryParse rejects becomes 0.0 instead of an error.
                    case Enums.eTokenType.value_number:
                        try
                        {
                            double valueLeft;
                            if(double.TryParse(m_Tokenizer.m_value.ToString(), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out valueLeft))
                            {
                                codeLeft = new OpCodeImmediate(Enums.eEvalType.NumberType, valueLeft);
                            }
                            else
                            {
                                codeLeft = new OpCodeImmediate(Enums.eEvalType.NumberType, 0.0);
                            }                                
                        }
                        catch (System.Exception)
                        {
                            throw new System.Exception("Could not parse number: " + m_Tokenizer.m_value.ToString());
                        }
                        Next();
                        goto endswitch;
                    case Enums.eTokenType.value_pi:
                        codeLeft = new OpCodeImmediate(Enums.eEvalType.NumberType, System.Math.PI);
                        Next();
                        goto endswitch;
                    case Enums.eTokenType.value_string:
                        codeLeft = new OpCodeImmediate(Enums.eEvalType.StringType, m_Tokenizer.m_value.ToString());
                        Next();
                        goto endswitch;
                    case Enums.eTokenType.value_true:
                        codeLeft = new OpCodeImmediate(Enums.eEvalType.BooleanType, true);
                        Next();
                        goto endswitch;
                    // A function name becomes a FunctionType immediate holding its text, and the
                    // token is not advanced: the operator loop below meets the same function token
                    // and reads its argument list.
                    case Enums.eTokenType.function_acos:
                    case Enums.eTokenType.function_asin:
                    case Enums.eTokenType.function_atan:
                    case Enums.eTokenType.function_abs:
                    case Enums.eTokenType.function_ceiling:
                    case Enums.eTokenType.function_cos:
                    case Enums.eTokenType.function_cosh:
                    case Enums.eTokenType.function_floor:
                    case Enums.eTokenType.function_log:
                    case Enums.eTokenType.function_log10:
                    case Enums.eTokenType.function_lookup:
                    case Enums.eTokenType.function_max:
                    case Enums.eTokenType.function_min:
                    case Enums.eTokenType.function_round:
                    case Enums.eTokenType.function_sign:
                    case Enums.eTokenType.function_sin:
                    case Enums.eTokenType.function_sinh:
                    case Enums.eTokenType.function_sqrt:
                    case Enums.eTokenType.function_tan:
                    case Enums.eTokenType.function_tanh:
                    case Enums.eTokenType.function_truncate:
                        codeLeft = new OpCodeImmediate(Enums.eEvalType.FunctionType, m_Tokenizer.m_value.ToString());
                        goto endswitch;
                    // The inner expression starts again at none priority, so any operator may
                    // appear inside; a following close parenthesis is consumed here.
                    case Enums.eTokenType.open_parenthesis:
                        Next();
                        codeLeft = ParseExpr(null, Enums.ePriority.none);
                        if (TokenType() == Enums.eTokenType.close_parenthesis)
                        {
                            Next();
                        }
                        goto endswitch;                    
                    // Unary minus parses its operand at unaryminus priority, so only operators
                    // ranked above that are taken into the operand before OpCodeUnary wraps it;
                    // not works the same way at not priority.
                    case Enums.eTokenType.operator_minus:
                        Next();
                        codeLeft = ParseExpr(null, Enums.ePriority.unaryminus);
                        codeLeft = new OpCodeUnary(codeLeft, Enums.eTokenType.operator_minus);
                        goto endswitch;
                    case Enums.eTokenType.operator_not:
                        Next();
                        codeLeft = ParseExpr(null, Enums.ePriority.not);
                        codeLeft = new OpCodeUnary(codeLeft, Enums.eTokenType.operator_not);
                        goto endswitch;
                    // A leading plus is skipped and the operand read again, so "+5" and "++5" both
                    // give 5.
                    case Enums.eTokenType.operator_plus:
                        Next();
                        continue;
                    // The if keyword is dropped, and the rest is parsed at none priority and
                    // returned at once, skipping the operator loop at this level; the ternary case
                    // below then keeps one branch.
                    case Enums.eTokenType.function_if:
                        Next();
                        codeLeft = ParseExpr(null, Enums.ePriority.none);
                        return codeLeft;
                }
                // Reached with no operand when the token cannot start one, such as a close
                // parenthesis or end of formula, so "1+" fails here on the right of the plus. A
                // value_variable token is reported as an undefined variable, anything else as an
                // unexpected token, each with the token and equation filled into a localized
                // message.
                endswitch:
                if (codeLeft == null)
                {
                    if (m_Tokenizer.TokenType == Enums.eTokenType.value_variable)
                    {
                        throw new System.Exception(string.Format(StringLocalizer.Instance.GetLocalizedString("EquationParser_Error_UndefinedVariable"), m_Tokenizer.Value, m_Tokenizer.Equation));
                    }
                    else
                    {
                        throw new System.Exception(string.Format(StringLocalizer.Instance.GetLocalizedString("EquationParser_Error_UnexpectedToken"), m_Tokenizer.Value, m_Tokenizer.Equation));
                    }
                }
                // Each pass handles the current token if it binds tighter than priority, replacing
                // codeLeft with a larger tree; otherwise it exits to endloop with that token still
                // current.
                while (true)
                {
                    Enums.eTokenType oper = TokenType();
                    switch (oper)
                    {
                        // One-argument functions: the function token is consumed, the arguments
                        // are parsed, and exactly one is required, so "sqrt(16)" becomes
                        // OpCodeBinary(name immediate, sqrt, 16). At or above not priority the
                        // call is left for the caller.
                        case Enums.eTokenType.function_acos:
                        case Enums.eTokenType.function_asin:
                        case Enums.eTokenType.function_atan:
                        case Enums.eTokenType.function_abs:
                        case Enums.eTokenType.function_ceiling:
                        case Enums.eTokenType.function_cos:
                        case Enums.eTokenType.function_cosh:
                        case Enums.eTokenType.function_floor:
                        case Enums.eTokenType.function_log10:
                        case Enums.eTokenType.function_sign:
                        case Enums.eTokenType.function_sin:
                        case Enums.eTokenType.function_sinh:
                        case Enums.eTokenType.function_sqrt:
                        case Enums.eTokenType.function_tan:
                        case Enums.eTokenType.function_tanh:
                        case Enums.eTokenType.function_truncate:
                            if (priority >= Enums.ePriority.not)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                System.Collections.ArrayList paramss = ParseParameters();
                                if (paramss.Count == 1)
                                {
                                    codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, (OpCode)paramss[0]);
                                }
                                else
                                {
                                    throw new System.Exception("Invalid number of parameters for function " + codeLeft.Value.ToString() + " in equation \"" + m_eq + "\".");
                                }
                                goto endswitch2;
                            }
                        // log takes one or two arguments: "log(x)" keeps the name immediate on the
                        // left like the other one-argument functions, while "log(8, 2)" puts 8 and
                        // 2 on the two sides and drops the name immediate.
                        case Enums.eTokenType.function_log:
                            if (priority >= Enums.ePriority.not)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                System.Collections.ArrayList parameters = ParseParameters();
                                if (parameters.Count == 1)
                                {
                                    codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, (OpCode)parameters[0]);
                                }
                                else if (parameters.Count == 2)
                                {
                                    codeLeft = new OpCodeBinary(m_Tokenizer, (OpCode)parameters[0], oper, (OpCode)parameters[1]);
                                }
                                else
                                {
                                    throw new System.Exception("Invalid number of parameters for function " + m_Tokenizer.m_value.ToString());                                    
                                }
                                goto endswitch2;
                            }
                        // max, min and round need exactly two arguments, which become the left and
                        // right operands; "round(x)" throws.
                        case Enums.eTokenType.function_max:
                        case Enums.eTokenType.function_min:
                        case Enums.eTokenType.function_round:
                            if (priority >= Enums.ePriority.not)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                System.Collections.ArrayList parameters = ParseParameters();
                                if (parameters.Count == 2)
                                {
                                    codeLeft = new OpCodeBinary(m_Tokenizer, (OpCode)parameters[0], oper, (OpCode)parameters[1]);
                                }
                                else
                                {
                                    throw new System.Exception("Invalid number of parameters for function " + m_Tokenizer.m_value.ToString());
                                }
                                goto endswitch2;
                            }
                        case Enums.eTokenType.operator_and:
                            if (priority >= Enums.ePriority.and)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                // The right side is parsed at and priority, so lower-priority
                                // operators are left to the caller.
                                codeRight = ParseExpr(codeLeft, Enums.ePriority.and);
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, codeRight);
                                goto endswitch2;
                            }
                        // The right side is parsed at muldiv priority; an equal-priority operator
                        // after it stops that inner call, so "8/4/2" folds as (8/4)/2.
                        case Enums.eTokenType.operator_div:
                        case Enums.eTokenType.operator_mod:
                        case Enums.eTokenType.operator_mul:                            
                            if (priority >= Enums.ePriority.muldiv)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                codeRight = ParseExpr(codeLeft, Enums.ePriority.muldiv);
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, codeRight);
                                goto endswitch2;
                            }
                        // All comparison operators share equality priority, so "a<b==c" folds left
                        // as (a<b)==c.
                        case Enums.eTokenType.operator_deq:
                        case Enums.eTokenType.operator_eq:
                        case Enums.eTokenType.operator_ge:
                        case Enums.eTokenType.operator_gt:
                        case Enums.eTokenType.operator_le:
                        case Enums.eTokenType.operator_lt:                            
                        case Enums.eTokenType.operator_ne:
                            if (priority >= Enums.ePriority.equality)
                            {
                                goto endloop;
                            }
                            else
                            {
                                oper = TokenType();
                                Next();
                                codeRight = ParseExpr(codeLeft, Enums.ePriority.equality);
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, codeRight);
                                goto endswitch2;
                            }
                        case Enums.eTokenType.operator_minus:
                        case Enums.eTokenType.operator_plus:
                            if (priority >= Enums.ePriority.plusminus)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                codeRight = ParseExpr(codeLeft, Enums.ePriority.plusminus);
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, codeRight);
                                goto endswitch2;
                            }
                        case Enums.eTokenType.operator_or:
                            if (priority >= Enums.ePriority.or)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                codeRight = ParseExpr(codeRight, Enums.ePriority.or);
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, codeRight);
                                goto endswitch2;
                            }
                        // Nothing follows the percent sign, so the node gets a constant right
                        // operand built from the text "1" to fill the two-operand form: "50%"
                        // becomes OpCodeBinary(50, percent, 1).
                        case Enums.eTokenType.operator_percent:
                            if (priority >= Enums.ePriority.percent)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                OpCode inPercent = new OpCodeImmediate(Enums.eEvalType.NumberType, "1");
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, inPercent);
                                goto endswitch2;
                            }
                        // Power also stops on an equal-priority token, so "2^3^2" folds as
                        // (2^3)^2, which is 64.
                        case Enums.eTokenType.operator_power:
                            if (priority >= Enums.ePriority.power)
                            {
                                goto endloop;
                            }
                            else
                            {
                                Next();
                                codeRight = ParseExpr(codeLeft, Enums.ePriority.power);
                                codeLeft = new OpCodeBinary(m_Tokenizer, codeLeft, oper, codeRight);
                                goto endswitch2;
                            }
                        // A ternary is settled while parsing, and only the chosen branch's tree
                        // survives. The condition counts only when codeLeft.Value reads as true or
                        // false under bool.TryParse; otherwise codeLeft is returned with the then
                        // token still current.
                        case Enums.eTokenType.operator_tern_then:
                            bool useValue = false;
                            if (bool.TryParse(codeLeft.Value.ToString(), out useValue))
                            {
                                // True branch: step past the then token, parse the then part, step
                                // past the token that ended it, and parse the else part only to
                                // consume its tokens, discarding its tree.
                                if (useValue)
                                {
                                    Next();
                                    codeLeft = this.ParseExpr(null, Enums.ePriority.none);
                                    this.Next();
                                    this.ParseExpr(null, Enums.ePriority.none);
                                }
                                else
                                {
                                    // False branch: skip tokens, counting each then token up and
                                    // each else token down, until the matching else. For "false
                                    // then (true then 1 else 2) else 3" the count goes 1, 2, 1, 0,
                                    // stopping on the second else, and 3 is parsed.
                                    int countThens = 1;
                                    while (countThens > 0 && TokenType() != Enums.eTokenType.end_of_formula)
                                    {
                                        this.Next();
                                        if (TokenType() == Enums.eTokenType.operator_tern_then)
                                        {
                                            countThens++;
                                        } 
                                        else if(TokenType() == Enums.eTokenType.operator_tern_else)
                                        {
                                            countThens--;
                                        }
                                    }
                                    this.Next();
                                    codeLeft = this.ParseExpr(null, Enums.ePriority.none);
                                }
                            } 
                            // The chosen branch is returned at once, so nothing after the else
                            // part is combined at this level.
                            return codeLeft;
                        default:
                            goto endloop;
                    }
                    endswitch2:
                    continue;
                }       
                // A number right after a finished operand, as in "2 3", is refused here instead of
                // being left for the caller.
                endloop: if (TokenType() == Enums.eTokenType.value_number)
                {
                    throw new System.Exception("Unexpected number without previous operator.");
                }
                return codeLeft;
            }
        }

        /// <summary>
        /// Advances only while not at end of formula, so extra calls at the end, as in the
        /// else-skipping loop, leave the token there.
        /// </summary>
        void Next()
        {
            if (TokenType() != Enums.eTokenType.end_of_formula)
            {
                this.m_Tokenizer.NextToken(false);                
            }
        }

        Enums.eTokenType TokenType()
        {
            return this.m_Tokenizer.TokenType;
        }

        /// <summary>
        /// Reads a parenthesized argument list and returns the argument trees in order. Without an
        /// opening parenthesis it returns an empty list, which every caller rejects as a wrong
        /// parameter count. Commas and semicolons both separate arguments. If the closing
        /// parenthesis is missing, ParseExpr reaches end of formula and throws its unexpected-token
        /// error.
        /// </summary>
        System.Collections.ArrayList ParseParameters()
        {
            System.Collections.ArrayList args = new System.Collections.ArrayList();
            if (TokenType() != Enums.eTokenType.open_parenthesis)
            {
                return args;
            }
            this.Next();
            // Each argument is a full expression at none priority; two arguments with no
            // separator, as in "max(1 2)", throw from ParseExpr on the second number.
            while (TokenType() != Enums.eTokenType.close_parenthesis)
            {
                OpCode arg = this.ParseExpr(null, Enums.ePriority.none);
                args.Add(arg);
                if (TokenType() == Enums.eTokenType.semicolon || TokenType() == Enums.eTokenType.comma)
                {
                    this.Next();
                }
            }
            this.Next();            
            return args;            
        }

        /// <summary>
        /// Rewrites exponent suffixes into multiplications by a decimal literal: "1.5E+03*2"
        /// becomes "1.5 * 1000*2" and "2E-2" becomes "2 * 0.01". Only an uppercase E followed by a
        /// sign and at least one digit is rewritten, and the first E that doesn't fit ends the
        /// rewriting. Null or empty input is returned unchanged.
        /// </summary>
        string ReplaceE(string str)
        {
            if (!(string.IsNullOrEmpty(str)))
            {
                int exponentCue = str.IndexOf("E", 0);
                while (exponentCue != -1)
                {
                    if (exponentCue > 0 && char.IsLetter(str[exponentCue - 1]))
                    {
                        break; // use dimension name
                    }
                    // A sign and at least one digit must follow E, so "2E" or "E+x" ends the
                    // rewriting.
                    if (exponentCue + 2 >= str.Length || !char.IsDigit(str[exponentCue + 2]))
                    {
                        break;
                    }
                    char operationChar = str[exponentCue + 1];
                    char cur = str[exponentCue + 2];
                    // After the loop, count-3 is the number of digits and count-1 the length of
                    // the E, sign and digits text: for "E+03*" count ends at 5, giving 2 digits
                    // and "E+03". When the digits run to the end, as in "2E-2", the extra
                    // increment before break keeps these sums right (count 4, one digit, "E-2").
                    int count = 3;
                    while (char.IsDigit(cur))
                    {
                        if (exponentCue + count >= str.Length)
                        {
                            count++;
                            break;
                        }
                        cur = str[exponentCue + count];
                        count++;
                    }
                    // For "E+03" number is 3; a digit run too long for an int makes int.Parse
                    // throw an OverflowException.
                    int number = int.Parse(str.Substring(exponentCue + 2, count - 3));
                    string toInsert = "";
                    // number-1 zeros: with number 3, toInsert is "00", giving "1000" for a plus
                    // and "0.001" for a minus; number 0 gives a factor of 1.
                    for (int i = 0; i < number - 1; i++)
                    {
                        toInsert = "0" + toInsert;
                    }
                    // An en dash counts as a minus; any other character after E ends the
                    // rewriting.
                    if (operationChar == '-' || operationChar == '–')
                    {
                        // string.Replace swaps every copy of the same exponent text, and the
                        // inserted text holds no E, so the next search from the start finds the
                        // next unrewritten E.
                        str = str.Replace(str.Substring(exponentCue, count - 1), " * " + (number == 0 ? "1" : "0." + toInsert + "1"));
                    } else if (operationChar == '+')
                    {
                        str = str.Replace(str.Substring(exponentCue, count - 1), " * " + (number == 0 ? "1" : "10" + toInsert));
                    } else
                    {
                        break;
                    }
                    exponentCue = str.IndexOf("E", 0);
                }
            }
            return str;
        }
    }
}
