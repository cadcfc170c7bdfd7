// Stand-in for the host's COM reference-attachment collection of a model (Bentley.Interop.MicroStationDGN.Attachments).
// The stand-in's design file keeps no reference attachments, so a model's collection holds none and Remove finds none.
using System;
using System.Collections;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class AttachmentsObject : Attachments
    {
        public IEnumerator GetEnumerator()
        {
            return new object[0].GetEnumerator();
        }

        public void Remove(object AttachmentSpecifier)
        {
            throw new ArgumentException("No attachment " + AttachmentSpecifier + " in this model");
        }
    }
}
