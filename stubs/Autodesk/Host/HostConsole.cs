// Plumbing of the Autodesk host stand-in (no host API): the host's command line. The running program
// (stubs/acad) points Input at its own source of lines; Editor prompts, host dialogs and messages go through
// here. Words left over on a command line (a space is Enter, as on the host's command line) are answered first.
using System;
using System.Collections.Generic;
using System.IO;

namespace AutodeskHost
{
    public static class HostConsole
    {
        private static readonly Queue<string> pending = new Queue<string>();

        /// <summary>Where the next input line comes from; null at the end of input.</summary>
        public static Func<string> Input { get; set; } = () => Console.In.ReadLine();

        /// <summary>Where messages and prompts go.</summary>
        public static TextWriter Out { get; set; } = Console.Out;

        /// <summary>Answers queued ahead of the input (the rest of a typed command line).</summary>
        public static void Push(IEnumerable<string> answers)
        {
            foreach (var a in answers) pending.Enqueue(a);
        }

        public static void ClearPending() => pending.Clear();

        public static bool HasPending => pending.Count > 0;

        /// <summary>Reads the next answer: a queued word, else the next input line (null at the end of input).</summary>
        public static string ReadLine()
        {
            if (pending.Count > 0) return pending.Dequeue();
            return Input?.Invoke();
        }

        /// <summary>Writes a prompt and reads its answer, which is echoed so the transcript reads as typed.</summary>
        public static string Prompt(string message)
        {
            Write(message);
            string answer = ReadLine();
            Out.WriteLine(answer == null ? "" : " " + answer);
            Out.Flush();
            return answer;
        }

        public static void Write(string text)
        {
            Out.Write(text);
            Out.Flush();
        }

        public static void WriteLine(string text)
        {
            Out.WriteLine(text);
            Out.Flush();
        }
    }
}
