// Stand-in for the C++ runtime start-up's Progress (global namespace): how far a module's initialization got.
public enum Progress
{
    Never = 0,
    Started = 1,
    Finished = 2,
}
