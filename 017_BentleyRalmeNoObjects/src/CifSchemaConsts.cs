namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Names and versions of the civil schemas: the civil domain schemas are named "Bentley_Civil__Model..." (as the
    /// schema names the model libraries keep as previous names show), the objects' custom attribute schema (prefix
    /// "bco") and the text field path attribute the presentation layer adds to a schema.
    /// </summary>
    public static class CifSchemaConsts
    {
        public const string RootCivilSchemaNamePrefix = "Bentley_Civil";
        public const string InitialSchemaNamePrefix = "Bentley_Civil__";
        public const int Major = 3;
        public const int Minor = 1;

        public const string CustomAttributeSchemaName = "Bentley_Civil__Objects_CustomAttributes";
        public const int CustomAttributeVersionMajor = 1;
        public const int CustomAttributeVersionMinor = 0;

        public const string TextFieldPathAttributeClassName = "TextFieldPath";
        public const string TextFieldPathPropertyName = "Path";
    }
}
