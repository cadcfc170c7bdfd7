namespace APP.Documents.ProcessingInstructions.FileOperations
{
    using System.Xml.Serialization;
    using BRIVABEX.Python;
    using BRIVABEX.Json;

    using BRIVABEX.Diagnostics;
    using BRIVABEX.IO.Extensions;


    using BRIVABEX.Localisation.Extensions;
    using BRIVABEX.Localisation;


    using APP.Python.Extensions;
    using APP.Json.Extensions;

    using APP;

    using System.Net.Mail;
    using System.Net.Mime;



    using BRIVABEX.Serialization;

    /// <summary>
    /// XmlInclude lets the serializer read and write ModifyReference wherever a FileOperation is
    /// declared.
    /// </summary>
    [XmlInclude(typeof(ModifyReference))]
    public class FileOperation
    {
        public FileOperation()
        {
        }
    }



}
