/*
 * Adds a Clone extension that copies an element in memory against the active model, without
 * writing the copy to the file and with annotation scaling disabled.
 */
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace Signals.Draw
{
    public static class Extensions
    {
        public static Element Clone(this Element elementToCopy)
        {
            // using to dispose unmananged DGN resources
            using (ElementCopyContext copyContext = new ElementCopyContext(Session.Instance.GetActiveDgnModel()))
            {
                // False keeps the copy out of the model; a caller that wants it stored must add
                // it.
                copyContext.WriteElements = false;
                copyContext.DisableAnnotationScaling = true;

                Element copy = copyContext.DoCopy(elementToCopy);
                return copy;
            }
        }
    }
}
