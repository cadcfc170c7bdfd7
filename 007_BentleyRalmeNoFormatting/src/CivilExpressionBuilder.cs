using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;


namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Provides a delegation for getting Civil Expression using relative stations or with the direct Civil Expression function call.
    /// </summary>
    public sealed class CivilExpressionBuilder
        {
        /// <summary>
        /// Stays null until RegisterStationOffsetGetter is called, and a later registration
        /// replaces the earlier one, so only one getter is active at a time.
        /// </summary>
        private static DelegateCivilExpressionGetter s_civilExpressionGetter;
        /// <summary>
        /// Public and writable, so code outside this class can set it directly without going
        /// through RegisterSetCachingAction.
        /// </summary>
        public static Action<bool> s_setCaching;

        /// <summary>
        /// Provide a function that will used to get an expression via a relative station, given an offset.
        /// </summary>
        /// <param name="civilExpressionGetter">Function provided by Station manager to get an expression given station.</param>
        public static void RegisterStationOffsetGetter(DelegateCivilExpressionGetter civilExpressionGetter)
            {
            // Passing null unregisters the getter, and GetCivilExpression then returns null again.
            s_civilExpressionGetter = civilExpressionGetter;
            }

        /// <summary>
        /// Get the Civil Expression for specific argument list, funnction type and element.
        /// </summary>
        /// <param name="arguments">A list of arguments assoaciated with civil expressions</param>
        /// <param name="functionType">Type of civil expression to get</param>
        /// <param name="element">Element that the Civil Expression should be attached to</param>
        /// <returns>A string returned from the civil expression</returns>
        public static object GetCivilExpression(List<object> arguments, CivilExpressionMethodType functionType, Element element)
            {
            // With no getter registered, every expression request yields null rather than
            // throwing, so callers must handle a null result.
            if (s_civilExpressionGetter != null)
                {
                return s_civilExpressionGetter(arguments, functionType, element);
                }
            return null;
            }

        /// <summary>
        /// Provide a function that will used to change state of comparer setting.
        /// </summary>
        /// <param name="func">Callback with boolean argument.</param>
        public static void RegisterSetCachingAction(Action<bool> func)
            {
            s_setCaching = func;
            }

        /// <summary>
        /// Provide notification to comparer setting about changes.
        /// </summary>
        /// <param name="value">Value to set in the comparer setting.</param>
        public static void SetCaching(bool value)
            {
            // With no action registered the call does nothing, so caching notifications sent early
            // are lost rather than queued.
            if (s_setCaching != null)
                {
                s_setCaching(value);
                }
            }

        /// <summary>
        /// Calback function for civil expression
        /// </summary>
        public delegate object DelegateCivilExpressionGetter(List<object> arguments, CivilExpressionMethodType functionType, Element element);
        }
}
