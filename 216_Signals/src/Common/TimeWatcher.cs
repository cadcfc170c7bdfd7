/*
 * Adds up time under names and prints a report. CreateTimer registers a record for a name once and
 * returns a NamedTimer whose LogElapsedTime event feeds that record. Several timers with the same
 * name share one total. Durations count only between StartTiming and StopTiming. Report lists the
 * records by total time, largest first, then prints the wall time between the two calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Common
{
    public delegate void WriteLineDelegate(string message);
    public delegate void LogElapsedTimeDelegate(string name, TimeSpan elapsed);
    public class TimeRecord
    {
        public string Name { get; set; }
        public TimeSpan Elapsed { get; set; }

        public int Count { get; set; }
    }
    public static class TimerManager
    {
        private static bool Started { get; set; } = false;
        private static Dictionary<string, TimeRecord> Timers { get; } = new Dictionary<string, TimeRecord>();
        public static WriteLineDelegate WriteLine = null;
        public static string Description { get; set; }

        private static DateTime StartTime { get; set; }
        private static DateTime StopTime { get; set; }

        public static TimeSpan TotalElapsedTime
        {
            get { return StopTime - StartTime; }
        }
        /// <summary>
        /// An existing name reuses its record, so any earlier totals are kept.
        /// </summary>
        public static NamedTimer CreateTimer(string name)
        {
            if (!Timers.ContainsKey(name))
            {
                TimeRecord record = new TimeRecord()
                {
                    Name = name,
                    Elapsed = new TimeSpan(),
                    Count = 0
                };


                Timers.Add(name, record);
            }

            NamedTimer result = new NamedTimer(name);
            result.LogElapsedTime += new LogElapsedTimeDelegate(LogElapsedTime);
            return result;
        }

        /// <summary>
        /// Ignores durations while timing is stopped and for names that Reset has cleared.
        /// </summary>
        private static void LogElapsedTime(string name, TimeSpan elapsed)
        {
            if (Started == false)
                return;
            if (Timers.ContainsKey(name))
            {
                Timers[name].Elapsed += elapsed;
                Timers[name].Count++;
            }
        }
        /// <summary>
        /// Prints nothing unless WriteLine is set. The count is padded to five characters, so 12
        /// becomes "   12". The average is the total divided by the count, for example 900 ms over
        /// 3 calls gives 300 ms. A zero count shows the total instead.
        /// </summary>
        public static void Report()
        {
            if (WriteLine == null)
                return;
            WriteLine("");
            WriteLine($"Timing Report for: {Description}");
            WriteLine("");

            WriteLine($"Count Elapsed            Average            Name ");
            WriteLine($"---------------------------------------------------------------------------------------------------------");

            foreach (var kp in Timers.OrderByDescending(i => i.Value.Elapsed))
            {
                string k = kp.Key;
                string count = kp.Value.Count.ToString();

                if (count.Length < 5)
                    count = count.PadLeft(5);
                  
                TimeSpan avg = (kp.Value.Count == 0)
                    ? kp.Value.Elapsed
                    : TimeSpan.FromTicks(kp.Value.Elapsed.Ticks / kp.Value.Count);

                WriteLine($"{count} {kp.Value.Elapsed.ToString("G")} {avg.ToString("G")} {k}");
            }


            if (Timers.Count > 0)
            {
                WriteLine($"      ------------------");
                WriteLine($"      {TotalElapsedTime.ToString("G")} Total");
            }

            WriteLine("");
        }

        public static void StartTiming()
        {
            StartTime = DateTime.Now;
            Started = true;
        }

        public static void StopTiming()
        {
            Started = false;
            StopTime  = DateTime.Now;
        }


        /// <summary>
        /// Clears only the records. The Started flag and the start and stop times stay as they
        /// were.
        /// </summary>
        public static void Reset()
        {
            Timers.Clear();
        }
    }
}
