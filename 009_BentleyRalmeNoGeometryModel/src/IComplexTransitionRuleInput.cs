/*
 * The read-only inputs of a complex transition: start and end offsets, a radius, back and ahead
 * tapers and transitions, a fillet method option and a sector option. TransitionSector is aliased
 * to the complex constructions type.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
    using Bentley.RalmeNo.Objects;

    using TransitionSector = Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector;

    public interface IComplexTransitionRuleInput
    {
        OffsetEntry StartOffset { get; }

        OffsetEntry EndOffset { get; }

        RadiusEntry Radius { get; }

        TaperDefinition BackTaper { get; }

        TaperDefinition AheadTaper { get; }

        TransitionDefinition BackTransition { get; }

        TransitionDefinition AheadTransition { get; }

        OptionEntry<FilletMethod> Method { get; }

        OptionEntry<TransitionSector> Sector { get; }
    }
}
