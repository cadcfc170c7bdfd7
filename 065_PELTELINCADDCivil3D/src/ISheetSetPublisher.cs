/*
 * Declares a contract for plotting the files in an ECSO_PlotData, returning error data, and for
 * cycling through a drawing's layouts.
 */
using PELTELIN.CADD.Civil3D.Core;
namespace PELTELIN.CADD.Civil3D
{
    using System;
    using System.Runtime.InteropServices;


    [Guid("9CDBB259-147E-4648-8B91-773571429A75")]
    public interface ISheetSetPublisher
    {
        ECSO_PlotErrorData PlotFiles(ECSO_PlotData plotFileData, bool userPrompt);

        void CycleLayouts(string drawingFilePath);
    }
}
