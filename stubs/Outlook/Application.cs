// Stand-in for the mail program's COM application object (ProgId "Outlook.Application"): VB's
// CreateObject finds this class by its ProgId. It makes mail items that are written to standard
// output when displayed; nothing is sent.
using System;
using System.Runtime.InteropServices;

namespace Outlook
{
    [ProgId("Outlook.Application")]
    public class Application
    {
        /// <summary>Item type 0 is a mail item, the only kind made here.</summary>
        public object CreateItem(int itemType)
        {
            if (itemType != 0)
                throw new ArgumentException("only mail items (0) are made", "itemType");
            return new MailItem();
        }
    }
}
