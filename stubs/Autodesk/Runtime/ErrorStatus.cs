// Stand-in for Autodesk.AutoCAD.Runtime.ErrorStatus: the error codes the stand-in's own checks raise.
namespace Autodesk.AutoCAD.Runtime
{
    public enum ErrorStatus
    {
        OK = 0,
        NotApplicable = 1,
        UndefinedLineType = 47,
        UnknownHandle = 73,
        InvalidExtents = 94,
        NotImplementedYet = 3,
        InvalidInput = 5,
        KeyNotFound = 52,
        DuplicateKey = 53,
        WasErased = 82,
        NotOpenForWrite = 83,
        NullObjectId = 88,
        NoActiveTransactions = 144,
        RegappIdNotFound = 146,
        FileNotFound = 151,
        InvalidDwgVersion = 157,
        DuplicateRecordName = 190,
        FileAccessErr = 202,
        AlreadyInDb = 235,
        WrongDatabase = 383,
        InvalidKey = 400,
        NotInDatabase = 426,
        BadDxfSequence = 430,
    }
}
