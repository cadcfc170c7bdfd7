/*
 * Splits a formula string into typed tokens, one per call to NextToken, for a parser that pulls
 * them as it goes. The Tokenizer keeps a one-character lookahead in m_CurrentChar, with m_Pos
 * always one past it, and NextChar advances both. NextToken switches on that character. It either
 * builds one- and two-character operators itself or hands off to ParseString, ParseNumber or
 * ParseIdentifier, which all append to the shared m_value and set m_Type. Each finished token is
 * stored as a Token and appended to a history list that PreviousToken reads. The Raise methods
 * build a message stamped with the token's start position and throw.
 */
using System;
using System.Collections.Generic;

using Bentley.RalmeNo.GeometryModel.SuperElevation;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    /// <summary>
    /// This class will take an formula and split it into pieces.
    /// </summary>
    public class Tokenizer
        {
        #region Keywords

        /// <summary>
        /// Key words of functions in the formula
        /// </summary>
        private const string PARSER_FUNC_ABS = "ABS";
        private const string PARSER_FUNC_ACOS = "ACOS";
        /// <summary>
        /// AND, OR, NOT and MOD map to operator token types rather than function types in
        /// ParseIdentifier.
        /// </summary>
        private const string PARSER_FUNC_AND = "AND";
        private const string PARSER_FUNC_ASIN = "ASIN";
        private const string PARSER_FUNC_ATAN = "ATAN";
        private const string PARSER_FUNC_CEILING = "CEILING";
        private const string PARSER_FUNC_COS = "COS";
        private const string PARSER_FUNC_COSH = "COSH";
        /// <summary>
        /// FALSE, TRUE, PI and INFINITY map to value types, so a formula cannot use these words as
        /// variable names.
        /// </summary>
        private const string PARSER_FUNC_FALSE = "FALSE";
        private const string PARSER_FUNC_FLOOR = "FLOOR";
        private const string PARSER_FUNC_LOOKUP = "LOOKUP";
        private const string PARSER_FUNC_IF = "IF";
        /// <summary>
        /// Besides this word, ParseIdentifier also accepts the current culture's text for positive
        /// infinity.
        /// </summary>
        private const string PARSER_FUNC_INFINITY = "INFINITY";
        private const string PARSER_FUNC_LOG = "LOG";
        /// <summary>
        /// Matched whole: ParseIdentifier takes digits into an identifier, so "LOG10" never splits
        /// into LOG and 10.
        /// </summary>
        private const string PARSER_FUNC_LOG10 = "LOG10";
        private const string PARSER_FUNC_MAX = "MAX";
        private const string PARSER_FUNC_MIN = "MIN";
        private const string PARSER_FUNC_MOD = "MOD";
        private const string PARSER_FUNC_NOT = "NOT";
        private const string PARSER_FUNC_OR = "OR";
        private const string PARSER_FUNC_PI = "PI";
        private const string PARSER_FUNC_ROUND = "ROUND";
        private const string PARSER_FUNC_SIGN = "SIGN";
        private const string PARSER_FUNC_SIN = "SIN";
        private const string PARSER_FUNC_SINH = "SINH";
        private const string PARSER_FUNC_SQRT = "SQRT";
        private const string PARSER_FUNC_TAN = "TAN";
        private const string PARSER_FUNC_TANH = "TANH";
        private const string PARSER_FUNC_TRUE = "TRUE";
        private const string PARSER_FUNC_TRUNCATE = "TRUNCATE";
        #endregion

        #region Variables
        /// <summary>
        /// Formula length fixed at construction; NextChar stops reading once m_Pos reaches it.
        /// </summary>
        private int m_Len;
        /// <summary>
        /// Index of the next character to read, always one past m_CurrentChar, so m_String[m_Pos]
        /// is a one-character lookahead (used by the comma check in ParseNumber).
        /// </summary>
        private int m_Pos;

        /// <summary>
        /// Set from m_Pos on each pass of NextToken, which makes it the 1-based position of the
        /// token's first character. In "ab+c", for example, the '+' token gets 3.
        /// </summary>
        private int m_StartPos;
        /// <summary>
        /// Kept equal to m_ParsedTokens.Count because both are updated together at the end of
        /// NextToken; PreviousToken indexes with it.
        /// </summary>
        private int m_numTokens;
        private string m_String;
        /// <summary>
        /// Text of the token being built: cleared at the start of NextToken, appended by the parse
        /// methods, and quoted by RaiseUnexpectedToken.
        /// </summary>
        public string m_value;

        /// <summary>
        /// Character under examination, with curly quotes already mapped to straight ones, or '\0'
        /// once the formula is used up.
        /// </summary>
        private char m_CurrentChar;
        /// <summary>
        /// Type of the token being built or last built; none means no token has been decided yet,
        /// which keeps NextToken's loop going.
        /// </summary>
        private Enums.eTokenType m_Type = Enums.eTokenType.none;

        /// <summary>
        /// Every token NextToken has returned, in order, including each repeated end_of_formula
        /// token.
        /// </summary>
        private List<Token> m_ParsedTokens;
        #endregion

        #region Constructors
        /// <summary>
        /// str must not be null, since str.Length is read at once. An empty string gives
        /// end_of_formula on the first NextToken.
        /// </summary>
        public Tokenizer(string str)
            {
            m_String = str;
            m_Len = str.Length;
            m_Pos = 0;
            m_numTokens = 0;

            m_ParsedTokens = new List<Token>();

            // Primes the lookahead with the first character. Without it the first NextToken would
            // see '\0' and report the end of the formula.
            NextChar();
            }
        #endregion

        #region Properties

        public string Equation
            {
            // Returns the formula as given; quote mapping in NextChar changes only m_CurrentChar,
            // never this string.
            get { return m_String; }
            }

        public Enums.eTokenType TokenType
            {
            get { return m_Type; }
            // Overwriting the type changes what RaiseUnexpectedToken reports, but not the Token
            // already stored in the list.
            set { m_Type = value; }
            }

        /// <summary>
        /// Gets the value
        /// </summary>
        public string Value
            {
            // Holds the same text as the Value of the Token just returned, until the next
            // NextToken call clears it.
            get { return m_value; }
            }

        /// <summary>
        /// Gets or sets the start position of the token
        /// </summary>
        public int StartPosition
            {
            get { return m_StartPos; }
            // A value set here is printed by RaiseError, but the next NextToken pass overwrites
            // it.
            set { m_StartPos = value; }
            }

        public Token PreviousToken
            {
            get
                {
                // Because the newest token is already in the list, m_numTokens - 2 is the one
                // before it; after three tokens it returns index 1. With exactly one token it
                // returns that token, and with none, [0] throws ArgumentOutOfRangeException.
                if (m_ParsedTokens.Count > 1) // subtract 1 since the current token has been added the tokens.
                    return m_ParsedTokens[m_numTokens - 2];

                return m_ParsedTokens[0];
                }
            }
        #endregion

        /// <summary>
        /// Get the next character
        /// </summary>
        private void NextChar()
            {
            // Past the end, m_Pos stays at m_Len and the current character becomes '\0', so extra
            // calls keep reporting the end.
            if (m_Pos < m_Len)
                {
                // A NUL character inside the text reads the same as the end of the formula.
                m_CurrentChar = m_String[m_Pos];

                // some exceptions cases for double quotes and single quotes 
                if (m_CurrentChar == '“' || m_CurrentChar == '”')
                    m_CurrentChar = '"';
                // Curly single quotes become ', so ‘abc’ tokenizes exactly like 'abc'.
                if (m_CurrentChar == '‘' || m_CurrentChar == '’')
                    m_CurrentChar = '\'';

                // Incremented after the read, which keeps m_Pos one past the current character.
                m_Pos++;
                }
            else
                {
                m_CurrentChar = '\0';
                }
            }

        /// <summary>
        /// Call repeatedly until a token of type end_of_formula comes back. When allowWhiteSpace is
        /// true each space becomes its own space token with empty value; when false, spaces are
        /// skipped.
        /// </summary>
        public Token NextToken(bool allowWhiteSpace)
            {
            m_value = "";
            // Reset so the parse methods append to an empty value and the loop can tell whether a
            // pass produced a token.
            m_Type = Enums.eTokenType.none;

            // Repeats only when a pass leaves the type as none, which happens for a skipped space.
            // For "  +" the two spaces are passed over and the token's start is the position of
            // '+'.
            while (true)
                {
                m_StartPos = m_Pos;
                switch (m_CurrentChar)
                    {
                    case '\0':
                        {
                        // Value stays empty here. Calling again at the end keeps returning
                        // end_of_formula tokens and adding them to the list.
                        m_Type = Enums.eTokenType.end_of_formula;
                        break;
                        }
                    case '-':
                    // The en dash itself is kept as the value, so callers must test the type, not
                    // the text "-".
                    case '–': // The – char is obtained when writing variable names in Word on a mac
                        {
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_minus;
                        break;
                        }
                        }
                    case '+':
                        {
                        // Single-character operators need no lookahead, so "**" gives two multiply
                        // tokens and "-5" gives a minus token and then the number 5.
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_plus;
                        break;
                        }
                    case '*':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_mul;
                        break;
                        }
                    case '/':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_div;
                        break;
                        }
                    case '%':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_percent;
                        break;
                        }
                    case '^':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_power;
                        break;
                        }
                    case '(':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.open_parenthesis;
                        break;
                        }
                    case ')':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.close_parenthesis;
                        break;
                        }
                    case '[':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.open_bracket;
                        break;
                        }
                    case ']':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.close_bracket;
                        break;
                        }
                    case '<':
                        {
                        // The '<' is consumed first and the next character decides. "<=" gives le,
                        // "<>" gives ne, and "<3" gives lt with '3' left current for the next
                        // call.
                        NextChar();

                        if (m_CurrentChar == '=')
                            {
                            // char + string concatenates, so the value is the two-character text
                            // "<=" or "<>".
                            m_value += '<' + m_CurrentChar.ToString();
                            NextChar();
                            m_Type = Enums.eTokenType.operator_le;
                            }
                        else if (m_CurrentChar == '>')
                            {
                            m_value += '<' + m_CurrentChar.ToString();
                            NextChar();
                            m_Type = Enums.eTokenType.operator_ne;
                            }
                        else
                            {
                            m_value += '<';
                            m_Type = Enums.eTokenType.operator_lt;
                            }
                        break;
                        }
                    case '>':
                        {
                        // '>' pairs only with '=', so "><" yields gt followed by lt.
                        NextChar();

                        if (m_CurrentChar == '=')
                            {
                            m_value += '>' + m_CurrentChar.ToString();
                            NextChar();
                            m_Type = Enums.eTokenType.operator_ge;
                            }
                        else
                            {
                            m_value += '>';
                            m_Type = Enums.eTokenType.operator_gt;
                            }
                        break;
                        }
                    case ',':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.comma;
                        break;
                        }
                    case ';':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.semicolon;
                        break;
                        }
                    case '?':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_tern_then;
                        break;
                        }
                    case ':':
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.operator_tern_else;
                        break;
                        }
                    case '=':
                        {
                        m_value += m_CurrentChar;

                        NextChar();
                        // "==" gives operator_deq, but only the first '=' was put in the value;
                        // only the type tells it apart from operator_eq.
                        if (m_CurrentChar == '=')
                            {
                            m_Type = Enums.eTokenType.operator_deq;
                            NextChar();
                            }
                        else
                            {
                            m_Type = Enums.eTokenType.operator_eq;
                            }
                        break;
                        }
                    // Reached only when a dot does not follow digits, since ParseNumber takes the
                    // decimal point after digits; ".5" becomes a dot token and then the number 5.
                    case '.': // decimal character
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        m_Type = Enums.eTokenType.dot;
                        break;
                        }
                    case '\'': // string start/end with single quote
                    case '\"': // string start/end with double quote
                        {
                        // ParseString consumes both delimiters, so the value holds only the text
                        // between them.
                        ParseString(true);
                        m_Type = Enums.eTokenType.value_string;
                        break;
                        }
                    // Only the ASCII space is handled here. A tab falls to the default branch and
                    // becomes a one-character variable token.
                    case ' ': // space (ignore in parsing)
                        {
                        if (allowWhiteSpace)
                            {
                            NextChar();

                            m_Type = Enums.eTokenType.space;
                            }
                        break;
                        }
                    default:
                        {
                        // Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
                        if (Char.IsDigit(m_CurrentChar))
                            {
                            ParseNumber();
                            }
                        else
                            {
                            // Letters, underscores and characters at or above 128 start an
                            // identifier; any other unmatched symbol, such as '!', also lands
                            // here.
                            ParseIdentifier();
                            }
                        break;
                        }
                    }


                // Every branch except a skipped space sets a type, so the loop ends after at most
                // one token.
                if (m_Type != Enums.eTokenType.none)
                    {
                    break;
                    }
                NextChar();
                }

            // add to list of tokens parsed
            Token token = new Token(m_value, m_Type);
            // Added before returning, so PreviousToken already counts this token.
            m_ParsedTokens.Add(token);
            m_numTokens++;
            return token;
            }

        #region Parsers
        /// <summary>
        /// With inQuote true, the current character must be the opening quote. With false, it reads
        /// to the end of the formula with no terminator and no error.
        /// </summary>
        public void ParseString(bool inQuote)
            {
            char stop = '\0';
            if (inQuote)
                {
                // The opening quote is remembered, so only the same kind closes the string; in
                // "it's" the ' is content.
                stop = m_CurrentChar;
                NextChar();
                }

            while (m_CurrentChar != '\0')
                {
                if (inQuote)
                    {
                    // A doubled closing quote stands for one literal quote: 'it''s' reads as it's.
                    // At the second quote the check below fails, so that quote is appended and
                    // skipped.
                    if (m_CurrentChar == stop)
                        {
                        NextChar();
                        if (m_CurrentChar != stop)
                            {
                            // The closing quote has already been consumed, so the next token
                            // starts after it.
                            return;
                            }
                        }
                    }
                m_value += m_CurrentChar;
                NextChar();
                }
            if (inQuote)
                {
                // RaiseError always throws; the position reported is that of the opening quote,
                // taken from m_StartPos.
                RaiseError("Incomplete string, missing " + stop.ToString() + "; String started", null);
                }
            }

        private void ParseIdentifier()
            {
            bool parsing = true;

            while (parsing)
                {
                // Characters at or above 128 count as identifier characters, so "a–b" with an en
                // dash is one variable name, while a leading en dash is read as minus before this
                // method runs.
                if (Char.IsLetterOrDigit(m_CurrentChar) || m_CurrentChar == '_' || m_CurrentChar >= Convert.ToChar(128))
                    {
                    m_value += m_CurrentChar;
                    NextChar();
                    }
                else
                    {
                    parsing = false;
                    }
                }

            // Upper-casing only the copy makes keywords case-insensitive ("sin", "Sin"), while the
            // token keeps its original spelling.
            string s1 = m_value.ToUpper();

            if (s1.Equals(PARSER_FUNC_ABS))
                {
                m_Type = Enums.eTokenType.function_abs;
                return;
                }
            if (s1.Equals(PARSER_FUNC_ACOS))
                {
                m_Type = Enums.eTokenType.function_acos;
                return;
                }
            if (s1.Equals(PARSER_FUNC_AND))
                {
                m_Type = Enums.eTokenType.operator_and;
                return;
                }
            if (s1.Equals(PARSER_FUNC_ASIN))
                {
                m_Type = Enums.eTokenType.function_asin;
                return;
                }
            if (s1.Equals(PARSER_FUNC_ATAN))
                {
                m_Type = Enums.eTokenType.function_atan;
                return;
                }
            if (s1.Equals(PARSER_FUNC_CEILING))
                {
                m_Type = Enums.eTokenType.function_ceiling;
                return;
                }
            if (s1.Equals(PARSER_FUNC_COS))
                {
                m_Type = Enums.eTokenType.function_cos;
                return;
                }
            if (s1.Equals(PARSER_FUNC_COSH))
                {
                m_Type = Enums.eTokenType.function_cosh;
                return;
                }
            if (s1.Equals(PARSER_FUNC_FALSE))
                {
                m_Type = Enums.eTokenType.value_false;
                return;
                }
            if (s1.Equals(PARSER_FUNC_FLOOR))
                {
                m_Type = Enums.eTokenType.function_floor;
                return;
                }
            if (s1.Equals(PARSER_FUNC_LOOKUP))
                {
                m_Type = Enums.eTokenType.function_lookup;
                return;
                }
            if (s1.Equals(PARSER_FUNC_IF))
                {
                m_Type = Enums.eTokenType.function_if;
                return;
                }
            // Double.PositiveInfinity.ToString() uses the current culture, so the accepted text
            // depends on it.
            if (s1.Equals(PARSER_FUNC_INFINITY) || s1.Equals(Double.PositiveInfinity.ToString()))
                {
                m_Type = Enums.eTokenType.value_infinity;
                return;
                }
            if (s1.Equals(PARSER_FUNC_LOG))
                {
                m_Type = Enums.eTokenType.function_log;
                return;
                }
            if (s1.Equals(PARSER_FUNC_LOG10))
                {
                m_Type = Enums.eTokenType.function_log10;
                return;
                }
            if (s1.Equals(PARSER_FUNC_MAX))
                {
                m_Type = Enums.eTokenType.function_max;
                return;
                }
            if (s1.Equals(PARSER_FUNC_MIN))
                {
                m_Type = Enums.eTokenType.function_min;
                return;
                }
            if (s1.Equals(PARSER_FUNC_MOD))
                {
                m_Type = Enums.eTokenType.operator_mod;
                return;
                }
            if (s1.Equals(PARSER_FUNC_NOT))
                {
                m_Type = Enums.eTokenType.operator_not;
                return;
                }
            if (s1.Equals(PARSER_FUNC_OR))
                {
                m_Type = Enums.eTokenType.operator_or;
                return;
                }
            if (s1.Equals(PARSER_FUNC_PI))
                {
                m_Type = Enums.eTokenType.value_pi;
                return;
                }
            if (s1.Equals(PARSER_FUNC_ROUND))
                {
                m_Type = Enums.eTokenType.function_round;
                return;
                }
            if (s1.Equals(PARSER_FUNC_SIGN))
                {
                m_Type = Enums.eTokenType.function_sign;
                return;
                }
            if (s1.Equals(PARSER_FUNC_SIN))
                {
                m_Type = Enums.eTokenType.function_sin;
                return;
                }
            if (s1.Equals(PARSER_FUNC_SINH))
                {
                m_Type = Enums.eTokenType.function_sinh;
                return;
                }
            if (s1.Equals(PARSER_FUNC_SQRT))
                {
                m_Type = Enums.eTokenType.function_sqrt;
                return;
                }
            if (s1.Equals(PARSER_FUNC_TAN))
                {
                m_Type = Enums.eTokenType.function_tan;
                return;
                }
            if (s1.Equals(PARSER_FUNC_TANH))
                {
                m_Type = Enums.eTokenType.function_tanh;
                return;
                }
            if (s1.Equals(PARSER_FUNC_TRUE))
                {
                m_Type = Enums.eTokenType.value_true;
                return;
                }
            if (s1.Equals(PARSER_FUNC_TRUNCATE))
                {
                m_Type = Enums.eTokenType.function_truncate;
                return;
                }

            // When no identifier character was consumed, the current character is put into the
            // value as a one-character variable token. NextChar is called here so the next call
            // to NextToken starts after that character.
            if (s1 == "")
                {
                // For input "!" this gives a variable token whose value is "!".
                m_value += m_CurrentChar;
                NextChar();
                m_Type = Enums.eTokenType.value_variable;
                return;
                }

            //If none of the above, the item is a variable.
            m_Type = Enums.eTokenType.value_variable;

            }


        /// <summary>
        /// Reads unsigned decimals only: there is no exponent, so "1e5" becomes the number 1
        /// followed by the variable "e5".
        /// </summary>
        private void ParseNumber()
            {
            m_Type = Enums.eTokenType.value_number;
            while (Char.IsDigit(m_CurrentChar))
                {
                m_value += m_CurrentChar;
                NextChar();
                }
            // Only one decimal point is taken: "12." keeps the trailing dot, and "3.5.2" gives
            // "3.5", a dot token, then "2".
            if (m_CurrentChar == '.')
                {
                m_value += m_CurrentChar;
                NextChar();
                while (Char.IsDigit(m_CurrentChar))
                    {
                    m_value += m_CurrentChar;
                    NextChar();
                    }
                return;
                }

            // Allow for the use of comma decimal separators
            if (m_CurrentChar == ',' && System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator == ","
                && m_Pos < m_Len && Char.IsDigit(m_String[m_Pos]))
                {
                // Reached only when the current culture's decimal separator is "," and the
                // character after the comma is a digit. "1,5" then becomes one number, including
                // inside "MAX(1,5)", while "1, 5" keeps the comma as a separator.
                char tempChar = m_CurrentChar;
                NextChar();
                if (Char.IsDigit(m_CurrentChar))
                    {
                    // The comma stays in the value, so turning it into a number must use the same
                    // comma-decimal culture.
                    m_value += tempChar;
                    while (Char.IsDigit(m_CurrentChar))
                        {
                        m_value += m_CurrentChar;
                        NextChar();
                        }
                    }
                }

            }
        #endregion

        #region Error Handling

        /// <summary>
        /// Never returns: it always throws a plain Exception. Only ex's message is copied into the
        /// text; ex itself is not attached.
        /// </summary>
        public void RaiseError(string msg, Exception ex)
            {
            msg = msg + " at position " + m_StartPos.ToString();
            if (ex != null)
                {
                msg = msg + "." + Environment.NewLine + ex.Message;
                }

            throw new Exception(msg);
            }

        public void RaiseUnexpectedToken(string msg)
            {
            if (string.IsNullOrEmpty(msg))
                msg = "";
            else
                msg += "; ";

            // Describes the last token. For a stray '+' with msg "Bad input" the text reads "Bad
            // input; Unexpected operator plus : +", then the position.
            RaiseError(msg + "Unexpected " + m_Type.ToString().Replace("_", " ") + " : " + m_value, null);
            }

        public void RaiseWrongOperator(Enums.eTokenType type, string valueLeft, string valueRight, string msg)
            {
            if (!string.IsNullOrEmpty(msg))
                {
                // A "[op]" placeholder in msg is replaced by the enum name. For example, "Bad
                // [op]" with operator_plus and left "Number" gives "Bad operator_plus. Cannot
                // apply the operator operator_plus on a Number".
                msg = msg.Replace("[op]", type.ToString());
                msg += ". ";
                }

            // e.g. Cannot apply the operator [type] on a Number/String ...
            msg += "Cannot apply the operator " + type.ToString();

            // An empty left operand reads "on nothing", and an empty right operand is left out.
            if (!string.IsNullOrEmpty(valueLeft))
                msg += " on a " + valueLeft;
            else
                msg += " on nothing";

            if (!string.IsNullOrEmpty(valueRight))
                msg += " and a " + valueRight;

            RaiseError(msg, null);
            }

        #endregion

        /// <summary>
        /// Determines whether the CurrentChar is a special math operator
        /// </summary>
        /// <returns>True if CurrentChar is % or ( or ) or * or + or . or / or ^ or - or _</returns>
        private bool IsOp()
            {
            if (m_CurrentChar == '%' ||
                 m_CurrentChar == '(' ||
                 m_CurrentChar == ')' ||
                 m_CurrentChar == '*' ||
                 m_CurrentChar == '+' ||
                 m_CurrentChar == '.' ||
                 m_CurrentChar == '/' ||
                 m_CurrentChar == '^' ||
                 m_CurrentChar == '-' ||
                 m_CurrentChar == '–' || // EN DASH Word on a mac
                 m_CurrentChar == '_')
                return true;
            return false;
            }

        }



    /// <summary>
    /// A token is a piece of the formula defined between special characters (,;).
    /// For example the formula (6 x 12) / 2, is split into: '(', '6', 'x', '12', ')', '/', '2'
    /// </summary>
    public class Token
        {
        private string mValue = "";

        private Enums.eTokenType mType;

        /// <summary>
        /// Value and type are stored as given; the Is* properties below classify the type on every
        /// read.
        /// </summary>
        public Token(string value, Enums.eTokenType type)
            {
            mValue = value;
            mType = type;
            }


        /// <summary>
        /// Gets whether the token is a function.
        /// </summary>
        /// <returns>True if the token type is a function</returns>
        public bool IsFunction
            {
            get
                {
                // Covers each function_ type that ParseIdentifier produces, 22 in all. AND, OR,
                // NOT and MOD are classed as operators and PI as a value, not as functions.
                if (mType == Enums.eTokenType.function_sin ||
                                    mType == Enums.eTokenType.function_sinh ||
                                    mType == Enums.eTokenType.function_asin ||
                                    mType == Enums.eTokenType.function_cos ||
                                    mType == Enums.eTokenType.function_cosh ||
                                    mType == Enums.eTokenType.function_acos ||
                                    mType == Enums.eTokenType.function_tan ||
                                    mType == Enums.eTokenType.function_tanh ||
                                    mType == Enums.eTokenType.function_atan ||
                                    mType == Enums.eTokenType.function_abs ||
                                    mType == Enums.eTokenType.function_ceiling ||
                                    mType == Enums.eTokenType.function_floor ||
                                    mType == Enums.eTokenType.function_if ||
                                    mType == Enums.eTokenType.function_log ||
                                    mType == Enums.eTokenType.function_log10 ||
                                    mType == Enums.eTokenType.function_lookup ||
                                    mType == Enums.eTokenType.function_max ||
                                    mType == Enums.eTokenType.function_min ||
                                    mType == Enums.eTokenType.function_round ||
                                    mType == Enums.eTokenType.function_sign ||
                                    mType == Enums.eTokenType.function_sqrt ||
                                    mType == Enums.eTokenType.function_truncate)
                    return true;
                return false;
                }
            }


        /// <summary>
        /// Gets whether the token is an operator.
        /// </summary>
        public bool IsOperator
            {
            get
                {
                // Includes the keyword operators and the ternary ? and :. Parentheses, brackets,
                // commas, semicolons and dots fall in none of the three groups.
                if (mType == Enums.eTokenType.operator_plus ||
                                    mType == Enums.eTokenType.operator_minus ||
                                    mType == Enums.eTokenType.operator_mul ||
                                    mType == Enums.eTokenType.operator_div ||
                                    mType == Enums.eTokenType.operator_percent ||
                                    mType == Enums.eTokenType.operator_ne ||
                                    mType == Enums.eTokenType.operator_gt ||
                                    mType == Enums.eTokenType.operator_ge ||
                                    mType == Enums.eTokenType.operator_eq ||
                                    mType == Enums.eTokenType.operator_le ||
                                    mType == Enums.eTokenType.operator_lt ||
                                    mType == Enums.eTokenType.operator_and ||
                                    mType == Enums.eTokenType.operator_or ||
                                    mType == Enums.eTokenType.operator_not ||
                                    mType == Enums.eTokenType.operator_power ||
                                    mType == Enums.eTokenType.operator_mod ||
                                    mType == Enums.eTokenType.operator_tern_then ||
                                    mType == Enums.eTokenType.operator_tern_else)
                    return true;
                return false;
                }
            }


        /// <summary>
        /// Gets whether the token has a constant value.
        /// </summary>
        public bool IsValue
            {
            get
                {
                if (mType == Enums.eTokenType.value_false ||
                                    mType == Enums.eTokenType.value_identifier ||
                                    mType == Enums.eTokenType.value_infinity ||
                                    mType == Enums.eTokenType.value_number ||
                                    mType == Enums.eTokenType.value_pi ||
                                    mType == Enums.eTokenType.value_string ||
                                    mType == Enums.eTokenType.value_true)
                    return true;
                return false;
                }
            }

        public Enums.eTokenType Type
            {
            get { return mType; }
            // Setting Type after tokenizing changes what IsFunction, IsOperator and IsValue
            // report, since they read mType on each call.
            set { mType = value; }
            }

        public string Value
            {
            get { return mValue; }
            set { mValue = value; }
            }
        }


    }
