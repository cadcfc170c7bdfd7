/*
 * Declares message and exception output as a type separate from Common.IMessageGenerator, despite
 * having identical members.
 */
using Bentley.Interop.MicroStationDGN;
using PavementMarkingTool;
using System;

namespace PavementMarkingTool
{
    public interface IMessageGenerator
    {
        void SendMessage(String message);
        void SendExceptionMessage(System.Exception ex);
    }
}
