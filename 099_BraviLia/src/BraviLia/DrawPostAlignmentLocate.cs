// DrawPostAlignmentLocate: picks the alignment a post is turned to and stationed on ("Relative" rotation with no
// active alignment name), then starts DrawPostAlignment (declared nowhere in 099; written from MainAssembly's call).
namespace BraviLia
{
    internal class DrawPostAlignmentLocate : DSPAlignmentLocate
    {
        protected override void StartPlacement()
        {
            SignsApp.microstation.CommandState.StartPrimitive(new DrawPostAlignment(), false);
        }
    }
}
