/*
 * Hash.Generate is checked on a three-byte file against an expected upper-case hex digest, and on
 * a path that cannot exist, where it must return an empty string instead of throwing.
 */
using System;
using System.IO;
using System.Text;
using Hasher;
using Xunit;

public class HashTests
{
    [Fact]
    public void Generate_GivesUpperCaseSha256OfTheFile()
    {
        string path = Path.GetTempFileName();
        try
        {
            // UTF8Encoding(false) writes no byte-order mark, so the file holds only the three
            // ASCII bytes being hashed.
            File.WriteAllText(path, "abc", new UTF8Encoding(false));
            Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", Hash.Generate(path));
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void Generate_MissingFile_GivesEmpty()
    {
        Assert.Equal("", Hash.Generate(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "none.bin")));
    }
}
