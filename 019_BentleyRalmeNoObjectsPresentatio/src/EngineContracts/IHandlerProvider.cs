// Stand-in for the civil engine's handler provider contract (declared by no part): the CAD layer's side that
// ObjectHandlerManager.Initialize is given (it takes the dispatcher, the presentation and published schemas, and
// offers the tree definitions and the presentation instance factory). Compiled with this library because it names its types.
using System.Collections.Generic;
using Bentley.EC.Controls;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IHandlerProvider
    {
        void RegisterHandlerDispatcher(IHandlerDispatcher dispatcher);
        void RegisterPresentationSchema(IECSchema schema);
        void RegisterPublishedSchema(IECSchema schema);
        IEnumerable<TreeDefinition> TreeDefinitions { get; }
        bool ShowMSProperties { get; }
        IPresentationIECInstanceFactory PresentationIECInstanceFactory { get; }
    }
}
