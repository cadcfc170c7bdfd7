// Stand-in for the mail program's mail item: Display writes the message (recipients, subject,
// body) to standard output in place of opening the message window.
using System;

namespace Outlook
{
    public class MailItem
    {
        public string To { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }

        public void Display(object modal = null)
        {
            Console.WriteLine("Mail to: " + To + " | Subject: " + Subject + (string.IsNullOrEmpty(Body) ? "" : " | " + Body));
            Console.Out.Flush();
        }
    }
}
