namespace App.LinkedFiles.ExcelFile
{
    /// <summary>
    /// One pay item of the quantity database joined with its column settings from the report XML.
    /// </summary>
    internal class JoinedPayItem<TPay, TXml>
    {
        internal JoinedPayItem(TPay pay, TXml xml)
        {
            Pay = pay;
            Xml = xml;
        }

        internal TPay Pay { get; }

        internal TXml Xml { get; }
    }
}
