/*
 * Declares the accessor that ObjectChangeInfo uses to read an instance's previous-state
 * ObjectSnapShot through NamedValueAccessor.TryGetFrom.
 */
using Bentley.Collections;

#pragma warning disable CS1591

namespace Bentley.RalmeNo.Objects
{
	[KeyName ("BCOE.PreviousState")]
	internal class PreviousStateAccessor : Bentley.Collections.NamedValueAccessor<PreviousStateAccessor, Bentley.RalmeNo.Objects.ObjectSnapShot> {}
}
