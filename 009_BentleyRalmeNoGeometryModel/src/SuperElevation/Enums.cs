/*
 * Holds the shared enumerations of the superelevation code and one helper, GetEvalType, which maps
 * a .NET Type to an evaluation category. The variable-name enums list names that
 * SuperelevationCalculator stores as global variables. The token, priority and operator enums
 * describe equation syntax. The rest name units, sides and file kinds. Member order fixes each
 * member's integer value, so inserting or reordering members changes those values.
 */
using System;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    //This class defines constants required for script
    public class Enums
    {
        /// <summary>
        /// Only the types listed count as numbers; any other type comes
        /// back as UnknownType.
        /// </summary>
        public static eEvalType GetEvalType(Type systemType)
        {
            // The comparison is by exact Type identity. Byte, SByte and nullable forms such as
            // double? are not listed, so they give UnknownType. A null argument matches no check
            // and also gives UnknownType.
            if (systemType == Type.GetType("System.Single") ||
                systemType == Type.GetType("System.Double") ||
                systemType == Type.GetType("System.Decimal") ||
                systemType == Type.GetType("System.Int16") ||
                systemType == Type.GetType("System.Int32") ||
                systemType == Type.GetType("System.Int64") ||
                systemType == Type.GetType("System.UInt32") ||
                systemType == Type.GetType("System.UInt16") ||
                systemType == Type.GetType("System.UInt64"))
            {
                return eEvalType.NumberType;
            }

            if (systemType == Type.GetType("System.Boolean"))
            {
                return eEvalType.BooleanType;
            }

            if (systemType == Type.GetType("System.String"))
            {
                return eEvalType.StringType;
            }

            return eEvalType.UnknownType;
        }

        //These are the GlobalVariables that can be used for rates
        public enum RateGlobalVars
        {
            /// <summary>
            /// The rate names are a subset of the transition names, which add MaxE. All of them are
            /// keys that SuperelevationCalculator.PopulateGlobalVariables fills.
            /// </summary>
            Radius,
            Speed,
            InitialCrossSlope,
            NRotatedLanes,
            PivotType,
            WidthLane
        }

        //These are the GlobalVariables that can be used for Transitions
        public enum TransitionGlobalVars
        {
            Radius,
            Speed,
            InitialCrossSlope,
            NRotatedLanes,
            PivotType,
            WidthLane,
            MaxE
        }

        public enum EquationType
        {
            Rate,
            Transition,
            CustomKeyStation
        }

        public enum eEvalType
        {
            /// <summary>
            /// UnknownType is declared first, so it is the value 0 and the default of any eEvalType
            /// field that is never assigned. OpCode.CanReturn refuses only this member.
            /// </summary>
            UnknownType,
            NumberType,
            BooleanType,
            StringType,
            ObjectType,
            FunctionType,
            ErrorType
        }

        public enum eStaggerSide
        {
            Center,
            Left,
            Right
        }

        public enum eUnitType
        {
            meters,
            feet,
            surveyfeet
        }
        /// <summary>
        /// Members are grouped as punctuation, operators, functions and values. The function names
        /// recur in LogicalOperators and MathOperators, but with different integer values.
        /// </summary>
        public enum eTokenType
        {
            none,
            open_parenthesis,
            close_parenthesis,
            open_bracket,
            close_bracket,
            end_of_formula,
            comma,
            dot,
            separator,
            space,
            semicolon,

            operator_plus,
            operator_minus,
            operator_mul,
            operator_div,
            operator_percent,
            operator_ne,
            operator_gt,
            operator_ge,
            operator_eq,
            operator_deq,
            operator_le,
            operator_lt,
            operator_and,
            operator_or,
            operator_not,
            operator_power,
            operator_mod,
            operator_tern_then,
            operator_tern_else,

            function_sin,
            function_sinh,
            function_asin,
            function_cos,
            function_cosh,
            function_acos,
            function_tan,
            function_tanh,
            function_atan,
            function_abs,
            function_ceiling,
            function_floor,
            function_if,
            function_log,
            function_log10,
            function_lookup,
            function_max,
            function_min,
            function_round,
            function_sign,
            function_sqrt,
            function_truncate,

            value_false,
            value_identifier,
            value_infinity,
            value_number,
            value_pi,
            value_string,
            value_true,
            value_variable /* \@(identifier) for MS expression table structures or place holder*/
        }

        /// <summary>
        /// Values rise with each line, from none (0) to unaryminus (11). Any code that compares
        /// priorities by value depends on this order, so a new level has to be inserted at its
        /// place in the sequence.
        /// </summary>
        public enum ePriority
        {
            none,
            or,
            and,
            not,
            equality,
            concat,
            plusminus,
            muldiv,
            power,
            func,
            percent,
            unaryminus
        }

        public enum LogicalOperators
        {
            /// <summary>
            /// The names are shared with eTokenType but the values are not: here function_if is 0.
            /// Converting between the two enums has to go by name, not by casting the integer.
            /// </summary>
            function_if,
            operator_and,
            operator_or,
            operator_not
        }

        public enum MathOperators
        {
            /// <summary>
            /// Likewise function_sin is 0 here. The list holds every function token of eTokenType
            /// except if and lookup.
            /// </summary>
            function_sin,
            function_sinh,
            function_asin,
            function_cos,
            function_cosh,
            function_acos,
            function_tan,
            function_tanh,
            function_atan,
            function_abs,
            function_ceiling,
            function_floor,
            function_log,
            function_log10,
            function_max,
            function_min,
            function_round,
            function_sign,
            function_sqrt,
            function_truncate
        }

        public enum OverlapVars
        {
            /// <summary>
            /// Except for WidthLane, these names are the keys AdjustTransitionsForOverlaps stores
            /// before a custom overlap equation runs. Curve1 names describe the exit of the first
            /// curve; Curve2 names describe the entry of the second.
            /// </summary>
            InitialCrossSlope,
            Curve1StartOfArc,
            Curve1EndOfArc,
            Curve1EndOfSpiral,
            Curve1FullSuperStation,
            Curve1ReverseCrownStation,
            Curve1ZeroCrossSlopeStation,
            Curve1NormalCrownStation,
            Curve1MaxE,
            Curve2StartOfArc,
            Curve2EndOfArc,
            Curve2StartOfSpiral,
            Curve2FullSuperStation,
            Curve2ReverseCrownStation,
            Curve2ZeroCrossSlopeStation,
            Curve2NormalCrownStation,
            Curve2MaxE,
            WidthLane
        }

        public enum CKSGlobalVars
        {
            /// <summary>
            /// Every name here has an entry in SuperelevationCalculator.PopulateGlobalVariables.
            /// </summary>
            Radius,
            Speed,
            InitialCrossSlope,
            NRotatedLanes,
            PivotType,
            WidthLane,
            MaxE,
            ComputedTransitionLength,
            SpiralExists,
            StartOfSpiral,
            SpiralLength,
            StartOfArc,
            NCRadius,
            RunoutStation,
            RunoffStation,
            ReverseCrownStation,
            FullSuperStation,
            OutLength,
            OutFullSuper,
            OutRunoffStation,
            OutRunoutStation,
            InLength,
            InRunoutStation,
            InRunoffStation,
            InFullSuperStation
        }

        public enum SuperelevationFileType
        {
            SEP,
            SUP
        }
    }
}
