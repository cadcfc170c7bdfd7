// Managed helpers of the module class: walking an alignment's native elements.
using System.Collections.Generic;
using Bentley.InRoads.Sdk;
using Bentley.InRoads.Sdk.Cogo;

internal static partial class Module1
{
    /// <summary>The event and regression points among the alignment's elements.</summary>
    internal static unsafe List<AlignmentElement> EventPoints(ALGalign* alignment)
    {
        var points = new List<AlignmentElement>();
        int count = CsMcdSSSDK.scadSDK_cogoCountNumberOfElements(alignment);
        for (int i = 0; i < count; i++)
        {
            var element = AlignmentElement.Create(CsMcdSSSDK.scadSDK_cogoElementByIndex(alignment, i), alignment);
            if (element is HorizontalEventPoint || element is HorizontalRegressionPoint || element is VerticalEventPoint || element is VerticalRegressionPoint)
                points.Add(element);
        }
        return points;
    }
}
