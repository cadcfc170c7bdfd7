using System;

class Program
{
    // HasherExample <file>: the file's SHA-256 as 64 upper-case hex digits (an empty line when it cannot be read).
    static void Main(string[] args)
    {
        Console.WriteLine(Hasher.Hash.Generate(args[0]));
    }
}
