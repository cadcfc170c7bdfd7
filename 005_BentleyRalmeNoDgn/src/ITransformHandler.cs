namespace Bentley.RalmeNo.Dgn
{
    /// <summary>
    /// A wrapper that pushes transforms onto its native view (viewport or view context) and pops the ones it pushed.
    /// </summary>
    public unsafe interface ITransformHandler
    {
        void PushTransform(Transform* trfs);

        void PopTransform();
    }
}
