namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using System;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    public partial class SlopeFormatter : IDisposable
    {
        private unsafe Bentley.Cif.GeometryModel.SDK.SlopeFormatter* m_nativeP;

    #region Constructor

        public unsafe SlopeFormatter()
        {
            Bentley.Cif.GeometryModel.SDK.SlopeFormatter* pInstance = null;
            bool succeeded = false;
            // Allocation and construction are separate steps, so the raw allocation can be freed
            // alone if construction fails.
            Bentley.Cif.GeometryModel.SDK.SlopeFormatter* tmp_pInstance = (Bentley.Cif.GeometryModel.SDK.SlopeFormatter*) NativeCppSDK4BehaviorsExportCAPI.new_CifSlopeFormatter(1);//Bentley::Cif::GeometryModel::SDK::SlopeFormatter
            try
            {
                // A null allocation skips the native constructor and leaves the pointer null.
                if (null == tmp_pInstance)
                {
                    pInstance = null;
                }
                else
                {
                    pInstance = NativeCppSDK4BehaviorsExportCAPI.CifSlopeFormatter_ctor(tmp_pInstance);//Bentley::Cif::GeometryModel::SDK::SlopeFormatter
                }
                succeeded = true;
            }
            finally
            {
                // Runs only when the native constructor threw, because succeeded is set after it
                // returns; the raw allocation is then deleted so it does not leak.
                if (!succeeded)
                {
                    NativeCppSDK4BehaviorsExportCAPI.delete_CifSlopeFormatter((Bentley.Cif.GeometryModel.SDK.SlopeFormatter*) tmp_pInstance, 1);//Bentley::Cif::GeometryModel::SDK::SlopeFormatter
                }
            }
            this.m_nativeP = pInstance;//Bentley::Cif::GeometryModel::SDK::SlopeFormatter
            GC.KeepAlive(this);
        }

    #endregion

    #region Finalizer

        /// <summary>	IDisposable Implemetation. </summary>
        ~SlopeFormatter()
        {
            InternalDispose();
        }

    #endregion

    #region Dispose

        private void Destroy()
        {
            InternalDispose();
        }

        [HandleProcessCorruptedStateExceptions]

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Either value of disposing leads to InternalDispose.
            if (disposing)
            {
                InternalDispose();
            }
            else
            {
                InternalDispose();
            }
        }
        /// <summary>	Releases unmanaged and - optionally - managed resources. </summary>
        public void Dispose()
        {
            Dispose(true);
            // Suppressing finalization after the explicit release keeps the finalizer from running
            // InternalDispose again.
            GC.SuppressFinalize(this);
        }
    #endregion

    }

}
