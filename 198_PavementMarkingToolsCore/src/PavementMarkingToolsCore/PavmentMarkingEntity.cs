/*
 * Reads the stripe extended data attached to a drawing object and exposes it as named strings. The
 * constructor fetches the values by ObjectId and copies them into a list. There are two views of
 * that list: the properties ending in X cast entries 0 to 11 directly to strings, while
 * BuildPavementMarkingFromXData fills the plain properties by splitting name=value entries at
 * other positions. The two views use different index mappings, so, for example, LayerX reads entry
 * 2 while Layer reads entry 4.
 */
using Autodesk.AutoCAD.DatabaseServices;
using PavementMarkingToolsCore.Drawing;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PavementMarkingToolsCore
{
    internal class PavmentMarkingEntity
    {
        public string EntityName { get { return "PavementMarking"; } }

        /// <summary>
        /// Starts empty, so IsValid stays false when no extended data is found.
        /// </summary>
        List<TypedValue> _typedValues = new List<TypedValue>();

        public PavmentMarkingEntity(ObjectId objectId)
        {
            var typedValues = StripingUtilityDWG.GetStripeXData(objectId);

            // When no data is found, a message is shown and the plain properties stay null, while
            // the X properties return empty strings.
            if (typedValues == null)
            {
                Active.InfoMessage("No Xrecord values found.");
                return;
            }
            // BuildPavementMarkingFromXData indexes up to entry 18, so a list with fewer than 19
            // entries throws ArgumentOutOfRangeException here.
            _typedValues = typedValues.ToList();
            BuildPavementMarkingFromXData();
        }

        public bool IsValid { get { return _typedValues.Count > 0; } }
        /// <summary>
        /// These casts throw InvalidCastException if an entry's value is not a string, and the
        /// getters need at least 12 entries.
        /// </summary>
        public string PayItemX { get { return IsValid ? (string)_typedValues[0].Value : string.Empty; } }
        public string DescriptionX { get { return IsValid ? (string)_typedValues[1].Value : string.Empty; } }
        public string LayerX { get { return IsValid ? (string)_typedValues[2].Value : string.Empty; } }
        public string BlockX { get { return IsValid ? (string)_typedValues[3].Value : string.Empty; } }
        public string ComputeMethodX { get { return IsValid ? (string)_typedValues[4].Value : string.Empty; } }
        public string ComputeMethodTypeX { get { return IsValid ? (string)_typedValues[5].Value : string.Empty; } }
        public string QuantityFactorX { get { return IsValid ? (string)_typedValues[6].Value : string.Empty; } }
        public string BlockScaleX { get { return IsValid ? (string)_typedValues[7].Value : string.Empty; } }
        public string BlockLibraryX { get { return IsValid ? (string)_typedValues[8].Value : string.Empty; } }
        public string CategoryPathX { get { return IsValid ? (string)_typedValues[9].Value : string.Empty; } }
        public string AlignmentNameX { get { return IsValid ? (string)_typedValues[10].Value : string.Empty; } }
        public string adhocX { get { return IsValid ? (string)_typedValues[11].Value : string.Empty; } }

        public string PayItem { get; set; }
        public string Description { get; set; }
        public string Layer { get; set; }
        public string Block { get; set; }
        public string ComputeMethod { get; set; }
        public string ComputeMethodType { get; set; }
        public string QuantityFactor { get; set; }
        public string BlockScale { get; set; }
        public string BlockLibrary { get; set; }
        public string CategoryPath { get; set; }
        public string AlignmentName { get; set; }
        public string adhoc { get; set; }
        public string UnitOfMeasure { get; set; }
        public string Side { get; set; }
        public string TotalLength { get; set; }
        public string SkipLength { get; set; }
        public string StripeLength { get; set; }
        public string Color { get; set; }
        public string Style { get; set; }
        public string Width { get; set; }

        private void BuildPavementMarkingFromXData()
        {
            // Keeps the text between the first and second equals sign, trimmed: "Layer= A" gives
            // "A", "K=a=b" gives "a", and text with no equals sign gives an empty string.
            var str = _typedValues[2].Value.ToString().Split('=');
            PayItem = string.Empty;
            if (str.Length > 1) PayItem = str[1].Trim();

            str = _typedValues[3].Value.ToString().Split('=');
            Description = string.Empty;
            if (str.Length > 1) Description = str[1].Trim();

            str = _typedValues[4].Value.ToString().Split('=');
            Layer = string.Empty;
            if (str.Length > 1) Layer= str[1].Trim();

            // These and BlockLibrary, CategoryPath and adhoc are set to empty rather than read, so
            // entries 5 to 8, 10, 11 and 13 are not used. This method does not set Color, Style or
            // Width.
            Block = string.Empty;
            ComputeMethod = string.Empty;
            ComputeMethodType = string.Empty;
            QuantityFactor = string.Empty;

            str = _typedValues[9].Value.ToString().Split('=');
            BlockScale = string.Empty;
            if (str.Length > 1) BlockScale = str[1].Trim();

            BlockLibrary = string.Empty;
            CategoryPath = string.Empty;

            str = _typedValues[12].Value.ToString().Split('=');
            AlignmentName = string.Empty;
            if (str.Length > 1) AlignmentName = str[1].Trim();

            adhoc = string.Empty;
            
            str = _typedValues[14].Value.ToString().Split('=');
            UnitOfMeasure = string.Empty;
            if (str.Length > 1) UnitOfMeasure = str[1].Trim();
            
            str = _typedValues[15].Value.ToString().Split('=');
            Side = string.Empty;
            if (str.Length > 1) Side = str[1].Trim();

            str = _typedValues[16].Value.ToString().Split('=');
            TotalLength = string.Empty;
            if (str.Length > 1) TotalLength = str[1].Trim();

            str = _typedValues[17].Value.ToString().Split('=');
            SkipLength = string.Empty;
            if (str.Length > 1) SkipLength = str[1].Trim();

            str = _typedValues[18].Value.ToString().Split('=');
            StripeLength = string.Empty;
            if (str.Length > 1) StripeLength = str[1].Trim();

        }
    }
}
