// Stand-in for the host's reference attachment (Bentley.DgnPlatformNET.DgnAttachment): a model of another design file
// shown in a model. The stand-in's design files hold no reference attachments, so none is ever made from a file; the
// type is what 202's and 216's shared utilities (the Common library) walk and filter.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public partial class DgnAttachment : DgnModelRef
    {
        internal DgnAttachment(ModelData data, string attachFileName) : base(data)
        {
            AttachFileName = attachFileName;
        }

        /// <summary>The attached design file's name as the attachment records it.</summary>
        public string AttachFileName { get; }

        /// <summary>The attached design file.</summary>
        public DgnFile GetDgnFile()
        {
            return new DgnFile(RefData.Design);
        }

        /// <summary>The attached model.</summary>
        public DgnModel GetDgnModel()
        {
            return new DgnModel(RefData);
        }

        /// <summary>True when the attached file is not found.</summary>
        public bool IsMissingFile
        {
            get { return RefData == null || !System.IO.File.Exists(AttachFileName); }
        }
    }
}
