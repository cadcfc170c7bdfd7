namespace BRIVABEX.SheetInfo.Methods._LaunchProcess
{
    /// <summary>
    /// The launched index process (declared nowhere; LaunchProcess creates it beside the revision and renumbering
    /// processes and nothing calls into it): it holds the application the index batch runs for.
    /// </summary>
    internal class CreateIndex
    {
        internal Application App;

        internal CreateIndex(Application app)
        {
            App = app;
        }
    }
}
