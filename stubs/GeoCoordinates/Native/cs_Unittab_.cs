// Stand-in for the coordinate system engine's native unit table entry (global cs_Unittab_, internal to the assemblies
// that point at it): an opaque native record (its leading 16 bits are the unit's type).
internal struct cs_Unittab_
{
}
