/*
 * Serves as the common base for processing-instruction file operations. XmlInclude lets the
 * serializer handle ModifyReference wherever a FileOperation is declared.
 */
namespace APP.Documents.ProcessingInstructions.FileOperations
{
    using System.Xml.Serialization;






    using APP;

    using System.Net.Mail;
    using System.Net.Mime;




    [XmlInclude(typeof(ModifyReference))]
    public class FileOperation
    {
        public FileOperation()
        {
        }
    }



}
