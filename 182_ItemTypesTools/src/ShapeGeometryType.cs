namespace ItemTypesTools
{
    /// <summary>
    /// Kind of geometry an element's data was read from (None until geometry is read)
    /// </summary>
    public enum ShapeGeometryType
    {
        None
    }
}
