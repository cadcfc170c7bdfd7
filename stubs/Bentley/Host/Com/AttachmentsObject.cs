// Stand-in for the host's COM reference-attachment collection of a model (Bentley.Interop.MicroStationDGN.Attachments):
// the model's AttachmentData, numbered from 1; Add reads the attached design file from its file.
using System;
using System.Collections;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class AttachmentsObject : Attachments
    {
        private readonly ModelData model;

        internal AttachmentsObject(ModelData model = null)
        {
            this.model = model;
        }

        private System.Collections.Generic.List<AttachmentData> List
        {
            get { return model == null ? new System.Collections.Generic.List<AttachmentData>() : AttachmentData.Of(model); }
        }

        public IEnumerator GetEnumerator()
        {
            return List.Select(a => (Attachment)new AttachmentObject(a)).GetEnumerator();
        }

        public int Count
        {
            get { return List.Count; }
        }

        public Attachment this[int Index]
        {
            get { return new AttachmentObject(List[Index - 1]); }
        }

        public Attachment Add(string FileSpecification, string ModelName, string LogicalName, string Description, ref Point3d MasterOrigin, ref Point3d ReferenceOrigin, bool TrueScale = true, bool DisplayImmediately = true)
        {
            if (model == null)
                throw new InvalidOperationException("No model to attach to");
            DesignData design = DesignFileFormat.Load(FileSpecification);
            AttachmentData attachment = new AttachmentData
            {
                Path = design.Path ?? FileSpecification,
                ModelName = ModelName,
                LogicalName = LogicalName ?? string.Empty,
                Description = Description ?? string.Empty,
                Design = design,
                DisplayFlag = DisplayImmediately,
                MasterOrigin = MasterOrigin,
                ReferenceOrigin = ReferenceOrigin,
                TrueScale = TrueScale,
            };
            List.Add(attachment);
            HostRuntime.Print("Reference attached: " + attachment.Path + " as " + attachment.LogicalName);
            return new AttachmentObject(attachment);
        }

        public Attachment AddCoincident1(string FileSpecification, string ModelName, string LogicalName, string Description, MsdAddAttachmentFlags Flags)
        {
            Point3d zero = new Point3d();
            // Of the flags, only the elements-visible bit is read, and true scale is always on;
            // the host applies each flag it is given.
            Attachment attachment = Add(FileSpecification, ModelName, LogicalName, Description, ref zero, ref zero, true,
                (Flags & MsdAddAttachmentFlags.msdAddAttachmentElementsVisible) != 0);
            return attachment;
        }

        public void Remove(object AttachmentSpecifier)
        {
            AttachmentData attachment = AttachmentSpecifier is Attachment
                ? ((AttachmentObject)AttachmentSpecifier).Data
                : List.FirstOrDefault(a => string.Equals(a.LogicalName, Convert.ToString(AttachmentSpecifier), StringComparison.OrdinalIgnoreCase));
            if (attachment == null || !List.Remove(attachment))
                throw new ArgumentException("No attachment " + AttachmentSpecifier + " in this model");
        }
    }
}
