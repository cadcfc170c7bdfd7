// Stand-in for the host's COM model object (Bentley.Interop.MicroStationDGN.ModelReference), a view of one model of the
// stand-in's DesignData: its name and description.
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

        public string Description
        {
            get { return Data.Description; }
        }

        /// <summary>The model's reference attachments.</summary>
        public Attachments Attachments
        {
            get { return new Bentley.Host.Com.AttachmentsObject(); }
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
