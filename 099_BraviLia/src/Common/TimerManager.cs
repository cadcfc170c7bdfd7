/*
 * Collects named timing totals and prints a summary. CreateTimer makes sure a TimeRecord exists
 * for the name and subscribes a private handler to the returned NamedTimer's LogElapsedTime event.
 * Each time reported to that handler adds to the record's total and count, but only between
 * StartTiming and StopTiming. Report writes one line per record, largest total first, through the
 * WriteLine delegate the caller assigns, and Reset drops all records.
 */
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Common
{
    public static class TimerManager
    {
        public static string Description { get; set; }
        public static WriteLineDelegate WriteLine;
        static Dictionary<string, TimeRecord> Timers { get; } = new Dictionary<string, TimeRecord>();
        static DateTime StartTime { get; set; }
        static DateTime StopTime { get; set; }
        public static TimeSpan TotalElapsedTime { get { return StopTime - StartTime; } }
        private static bool Started { get; set; } = false;

        /// <summary>
        /// Creates new named timer
        /// </summary>
        /// <param name="name"></param>
        /// <returns>Returns new named timer.</returns>
        public static NamedTimer CreateTimer(string name)
        {
            // A repeated name reuses its record, so several timers sharing one name pool into the
            // same total and count.
            if (!Timers.ContainsKey(name))
            {
                TimeRecord t = new TimeRecord { Name = name, Elapsed = new TimeSpan(), Count = 0 };
                Timers.Add(name, t);
            }
            NamedTimer namedTimer = new NamedTimer(name);
            namedTimer.LogElapsedTime += LogElapsedTime;
            return namedTimer;
        }

        /// <summary>
        /// Compute elapsed time.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="elapsed"></param>
        private static void LogElapsedTime(string name, TimeSpan elapsed)
        {
            // Times reported before StartTiming or after StopTiming are discarded.
            if (!Started)
                return;

            if (Timers.ContainsKey(name))
            {
                Timers[name].Elapsed += elapsed;
                Timers[name].Count++;
            }
        }

        /// <summary>
        /// Timing Report
        /// </summary>
        public static void Report()
        {
            // Nothing is printed until a WriteLine delegate is assigned.
            if (WriteLine == null)
                return;

            WriteLine.Invoke("");
            WriteLine.Invoke(string.Format("Timing Report for: {0}", Description));
            WriteLine.Invoke("");

            WriteLine.Invoke(string.Format("Count Elapsed            Average            Name "));
            WriteLine.Invoke(string.Format("---------------------------------------------------------------------------------------------------------"));
            foreach (KeyValuePair<string, TimeRecord> record in Timers.OrderByDescending(i => i.Value.Elapsed))
            {
                string name = record.Key;
                string countString = record.Value.Count.ToString();
                // Counts are right-aligned to five characters; longer counts print in full.
                if (countString.Length < 5)
                    countString = countString.PadLeft(5);

                // The average is total ticks divided by count, so 3 calls totalling 0.9 s average
                // 0.3 s. A zero count shows the total, which is then still zero, instead of
                // dividing by zero.
                TimeSpan ts = record.Value.Count == 0 ? record.Value.Elapsed : TimeSpan.FromTicks(record.Value.Elapsed.Ticks / record.Value.Count);
                WriteLine.Invoke(string.Format("{0} {1} {2} {3}", countString, record.Value.Elapsed.ToString("G"), ts.ToString("G"), name));
            }
            if (Timers.Count > 0)
            {
                WriteLine.Invoke(string.Format("      ------------------"));
                // TotalElapsedTime is stop minus start, so it reflects a run only after
                // StartTiming and then StopTiming.
                WriteLine.Invoke(string.Format("      {0} Total", TotalElapsedTime.ToString("G")));
            }
            WriteLine.Invoke("");
        }

        public static void StartTiming()
        {
            StartTime = DateTime.Now;
            Started = true;
        }

        public static void StopTiming()
        {
            Started = false;
            StopTime = DateTime.Now;
        }

        public static void Reset()
        {
            // Only records are cleared; start and stop times, Description and existing timer
            // subscriptions remain, and later reports for names not re-created are ignored.
            Timers.Clear();
        }
    }
}
