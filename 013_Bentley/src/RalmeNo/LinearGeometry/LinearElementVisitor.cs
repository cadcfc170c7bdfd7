namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Visitor over the kinds of <see cref="LinearElement"/>: each element's Accept calls the Visit overload of its own
    /// kind (a circle visits as a circular arc, a clothoid as a spiral, closed kinds as their open kinds).
    /// </summary>
    public abstract class LinearElementVisitor
    {
        public abstract void Visit(Line element);
        public abstract void Visit(Line3d element);
        public abstract void Visit(LineString element);
        public abstract void Visit(LineString3d element);
        public abstract void Visit(CircularArc element);
        public abstract void Visit(Spiral element);
        public abstract void Visit(LinearComplex element);
        public abstract void Visit(BSpline element);
        public abstract void Visit(CompoundElement element);
        public abstract void Visit(ProfileLine element);
        public abstract void Visit(ProfileLineString element);
        public abstract void Visit(ProfileCircularArc element);
        public abstract void Visit(ProfileParabola element);
        public abstract void Visit(ProfileComplex element);
    }
}
