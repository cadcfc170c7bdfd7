/*
 * Declares a contract for reporting plain text messages and exceptions, so callers depend only on
 * these two methods while an implementation decides where the output goes.
 */
using System;

using Bentley.ECObjects.Schema;

using BCOM = Bentley.Interop.MicroStationDGN;
using BE = Bentley.MstnPlatformNET;
using BD = Bentley.DgnPlatformNET;
using BDE = Bentley.DgnPlatformNET.Elements;
using BDM = Bentley.DgnPlatformNET.DgnEC;
using BM = Bentley.MicroStation;
using BW = Bentley.Windowing;
using BWWPF = Bentley.Windowing.WindowsPresentationFoundation;
using MSDE = Bentley.Interop.MicroStationDGN;
using BGT = Bentley.GeometryNET;
using BDM_MDG = Bentley.DgnPlatformNET.ElementHandler;

namespace DalvoLor
{
    public interface IMessageGenerator
    {
        void SendMessage(string message);
        /// <summary>
        /// Takes the exception object itself and leaves how it is formatted to the implementation.
        /// </summary>
        void SendExceptionMessage(Exception ex);
    }
}
