// Stand-in for the host's COM reference attachment (Bentley.Interop.MicroStationDGN.Attachment): a view of one
// AttachmentData; its levels are the attached file's.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class AttachmentObject : Attachment
    {
        internal AttachmentObject(AttachmentData data)
        {
            Data = data;
        }

        internal AttachmentData Data { get; }

        public string LogicalName
        {
            get { return Data.LogicalName; }
        }

        public string Description
        {
            get { return Data.Description; }
        }

        public DesignFile DesignFile
        {
            get { return new DesignFile(Data.Design, true); }
        }

        public Levels Levels
        {
            get { return new LevelsObject(Data.Design); }
        }

        public bool ElementsVisible
        {
            get { return Data.ElementsVisible; }
            set { Data.ElementsVisible = value; }
        }

        public bool DisplayFlag
        {
            get { return Data.DisplayFlag; }
            set { Data.DisplayFlag = value; }
        }
    }
}
