namespace BRIVABEX.SheetInfo.Methods
{
    /// <summary>
    /// The navigator's index methods (declared nowhere; written from its uses, as LaunchProcess and Process hold
    /// theirs): opening an index document (OpenIndex) and building the navigator's data set from it (BuildDataSet).
    /// </summary>
    internal class Navigator
    {
        internal Application App;
        internal _Navigator.OpenIndex OpenIndex;
        internal _Navigator.BuildDataSet BuildDataSet;

        internal Navigator(Application app)
        {
            App = app;
            OpenIndex = new _Navigator.OpenIndex(app);
            BuildDataSet = new _Navigator.BuildDataSet(app);
        }
    }
}
