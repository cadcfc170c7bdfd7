// Stand-in for the host's COM model object (Bentley.Interop.MicroStationDGN.ModelReference), a view of one model of the
// stand-in's DesignData: its name and description.
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class ModelReference : global::MicroStationDGN.ModelReference
    {
        internal ModelReference(ModelData data)
        {
            Data = data;
        }

        internal ModelData Data { get; }

        public string Name
        {
            get { return Data.Name; }
            set { Data.Name = value; }
        }

        public MsdModelType Type
        {
            get
            {
                MsdModelType type;
                return System.Enum.TryParse("msdModelType" + Data.Type, true, out type) ? type : MsdModelType.msdModelTypeNormal;
            }
        }

        public string Description
        {
            get { return Data.Description; }
        }

        /// <summary>The model's reference attachments.</summary>
        public Attachments Attachments
        {
            get { return new Bentley.Host.Com.AttachmentsObject(); }
        }

        /// <summary>The model's elements that the criteria accept, in model order.</summary>
        public ElementEnumerator Scan(ElementScanCriteria ScanCriteria = null)
        {
            return new ElementEnumerator(Data.Elements.Where(e => ScanCriteria == null || ScanCriteria.Accepts(e.Type))
                .Select(Bentley.Host.Com.ElementObject.From).ToList());
        }

        /// <summary>Makes this model the active one (its file becomes the active file).</summary>
        public void Activate()
        {
            if (HostRuntime.ActiveDesign != Data.Design)
                HostRuntime.Activate(Data.Design);
            HostRuntime.ActiveModel = Data;
        }
    }
}
