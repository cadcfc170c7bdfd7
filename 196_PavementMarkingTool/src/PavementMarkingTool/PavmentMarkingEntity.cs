using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace PavementMarkingTool
{
    /// <summary>
    /// Entity to represent a PavementMarking Xrecord entity on an object
    /// </summary>
    class PavmentMarkingEntity
    {
        /// <summary>
        /// Entity name of Xrecord
        /// </summary>
        public string EntityName
        {
            get { return "PavementMarking"; }
        }

        /// <summary>
        /// Xrecord values
        /// </summary>
        private List<TypedValue> _typedValues = new List<TypedValue>();

        /// <summary>
        /// Constructor that does the parsing for Xrecord values
        /// </summary>
        /// <param name="objectId">Object ID for Xrecord</param>
        public PavmentMarkingEntity(ObjectId objectId)
        {
            // Reads the Xrecord named "PavementMarking"; a null result leaves the list empty, so
            // IsValid is false.
            TypedValue[] values = PavementMarkingTool.Drawing.StripingUtilityDWG.GetXrecordValues(objectId, EntityName);
            if (values == null)
            {
                Active.InfoMessage("No Xrecord values found.");
            }
            else
            {
                _typedValues = values.ToList();
                ParseDescription();
            }
        }

        /// <summary>
        /// Checks if Xrecord values were found
        /// </summary>
        public bool IsValid
        {
            get
            {
                // Only checks that values exist. The accessors below still expect at least 12
                // string values in the fixed order.
                return _typedValues.Count > 0;
            }
        }

        /// <summary>
        /// Pay Item number
        /// </summary>
        public string PayItem
        {
            get
            {
                // Index 0 is the pay item. A value that is not a string makes this cast throw.
                return IsValid ? (string)_typedValues[0].Value : string.Empty;
            }
        }

        /// <summary>
        /// Description
        /// </summary>
        public string Description
        {
            get
            {
                // Index 1 is the description. ParseDescription takes its last three
                // comma-separated fields.
                return IsValid ? (string)_typedValues[1].Value : string.Empty;
            }
        }

        /// <summary>
        /// Layer name
        /// </summary>
        public string Layer
        {
            get
            {
                return IsValid ? (string)_typedValues[2].Value : string.Empty;
            }
        }

        /// <summary>
        /// Block name
        /// </summary>
        public string Block
        {
            get
            {
                return IsValid ? (string)_typedValues[3].Value : string.Empty;
            }
        }

        /// <summary>
        /// Compute method
        /// </summary>
        public string ComputeMethod
        {
            get
            {
                return IsValid ? (string)_typedValues[4].Value : string.Empty;
            }
        }

        /// <summary>
        /// Compute method type
        /// </summary>
        public string ComputeMethodType
        {
            get
            {
                return IsValid ? (string)_typedValues[5].Value : string.Empty;
            }
        }

        /// <summary>
        /// Quantity factor
        /// </summary>
        public string QuantityFactor
        {
            get
            {
                return IsValid ? (string)_typedValues[6].Value : string.Empty;
            }
        }

        /// <summary>
        /// Block scale
        /// </summary>
        public string BlockScale
        {
            get
            {
                return IsValid ? (string)_typedValues[7].Value : string.Empty;
            }
        }

        /// <summary>
        /// Block library
        /// </summary>
        public string BlockLibrary
        {
            get
            {
                return IsValid ? (string)_typedValues[8].Value : string.Empty;
            }
        }

        /// <summary>
        /// Category path
        /// </summary>
        public string CategoryPath
        {
            get
            {
                return IsValid ? (string)_typedValues[9].Value : string.Empty;
            }
        }

        /// <summary>
        /// AlignmentName name
        /// </summary>
        public string AlignmentName
        {
            get
            {
                return IsValid ? (string)_typedValues[10].Value : string.Empty;
            }
        }
        public string adhoc
        {
            get
            {
                // Index 12 would be out of range if the record holds only 11 values.
                return IsValid ? (string)_typedValues[11].Value : string.Empty;
            }
        }
        public string Color { get; set; }
        public string Style { get; set; }
        public string Width { get; set; }


        /// <summary>
        /// Helps parsing description
        /// </summary>
        private void ParseDescription()
        {
            Color = string.Empty;
            Style = string.Empty;
            Width = string.Empty;
            // Color, Style and Width stay empty when no record was read.
            if (!IsValid) return;

            // The color, style and width are read from the end of the list, so earlier fields may
            // hold commas inside quotes. For "A,Red,Solid,6" they are Red, Solid and 6.
            List<string> elements = PavementMarking.ParseDelimitedString(this.Description, ',');
            int items = elements.Count();
            // A description with fewer than three fields gives a negative index and throws.
            Color = elements[((short)items - 3)];
            Style = elements[((short)items - 2)];
            Width = elements[((short)items - 1)];
        }

        /// <summary>
        /// Helper to splot a comma delimited string into its parts
        /// </summary>
        /// <param name="value"></param>
        /// <param name="delimiter"></param>
        /// <returns></returns>
        public static List<string> ParseDelimitedString(string value, char delimiter)
        {

            bool insideQuote = false;
            bool insideElement = false;

            // quoted element value has opening and closing quote
            bool hasOpenQuote = false;
            char openQuote = new char();

            List<string> elements = new List<string>(); //storage for elements
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            foreach (char c in value)
            {
                if (insideElement)
                {
                    if (c != delimiter)
                    {
                        // append characters of the element until we hit a delimiter
                        sb.Append(c);
                    }
                    else
                    {
                        // once end of element is reached, save element into the collection; prepare for next element
                        elements.Add(sb.ToString());
                        // Reuses the builder for the next element instead of allocating a new one.
                        sb.Remove(0, sb.Length);

                        // reset flags
                        insideElement = false;
                    }
                }
                else if (insideQuote)
                {
                    // Only the same kind of quote that opened the element can close or escape it.
                    if ((c == '\'' || c == '\"') && openQuote == c)
                    {
                        // possibility of an end-quote; make sure it's not escaped by another one
                        if (hasOpenQuote)
                        {
                            hasOpenQuote = false;
                            // The second quote of a pair is kept as a literal, and the element
                            // stays open.
                            sb.Append(c); // an empty pair of quotes is translated as a single quote char; hence, one quote char is added
                        }
                        else
                            hasOpenQuote = true;
                    }
                    else if (hasOpenQuote && c == delimiter)
                    {
                        // once end of element is reached, save element into the collection; prepare for next element
                        elements.Add(sb.ToString());
                        sb.Remove(0, sb.Length);

                        // reset flags
                        insideQuote = false;
                    }
                    else if (!hasOpenQuote)
                    {
                        // we are inside a quoted element; append everything until we hit the end quote
                        sb.Append(c);
                    }
                    else
                    {
                        // do nothing
                    }
                }
                else
                {
                    // we have not begun reading anything yet
                    if (c == '\'' || c == '\"')
                    {
                        openQuote = c; // set quote type
                        insideQuote = true;
                        insideElement = false; //turn off flag for inside element
                        hasOpenQuote = false; // turn off flag for open quote
                    }
                    else if (c == delimiter)
                    {
                        // add an empty element
                        insideQuote = false;
                        insideElement = false;
                        // Two delimiters in a row, or a leading delimiter, give an empty element,
                        // so field positions stay fixed.
                        elements.Add(string.Empty);
                    }
                    else
                    {
                        insideQuote = false;
                        insideElement = true;
                        sb.Append(c);
                    }
                }
            }

            // Adds the last element, since no delimiter follows it. A trailing delimiter adds no
            // empty element at the end.
            if (insideQuote || insideElement) elements.Add(sb.ToString());

            return elements;
        }
    }

}
