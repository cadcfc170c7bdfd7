/*
 * Exposes a settable list of lightweight interest entries.
 */
using System.Collections.Generic;

namespace Bentley.RalmeNo.Model
{
    public interface ILightWeightInterestsProvider
    {
        List<LightWeightInterestEntry> LightWeightInterests { get; set; }
    }
}
