/*
 * Holds the chainable elements picked as an alignment together with one complex string built from
 * them through the MicroStation application. SetElements replaces both at once, so the list and
 * the complex string stay in step.
 */
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal class AlignmentSelection
    {
        private readonly List<ChainableElement> elements = new List<ChainableElement>();
        
        public bool HasElements => elements.Count > 0;

        public IReadOnlyList<ChainableElement> Elements => elements;

        public ComplexStringElement ElementsAsComplexString { get; private set; }

        public void SetElements(List<ChainableElement> elems, Application msApp)
        {
            // Clearing first means an empty list leaves the selection empty with a null complex
            // string, instead of keeping the previous elements.
            Clear();
            if (elems.Count > 0)
            {
                elements.AddRange(elems);
                UpdateComplexString(msApp);
            }
        }

        private void Clear()
        {
            elements.Clear();
            ElementsAsComplexString = null;
        }

        private void UpdateComplexString(Application msApp)
        {
            var elementArray = elements.ToArray(); // need to pass array by reference
            ElementsAsComplexString = msApp.CreateComplexStringElement1(ref elementArray);
        }

        public static AlignmentSelection CreateFromElements(List<ChainableElement> alignmentElements, Application msApp)
        {
            var alignmentSelection = new AlignmentSelection();

            alignmentSelection.SetElements(alignmentElements, msApp);

            return alignmentSelection;
        }
    }
}
