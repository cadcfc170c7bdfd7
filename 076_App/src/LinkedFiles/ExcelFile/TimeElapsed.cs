/*
 * Measures the seconds between successive calls: each call returns the time since construction or
 * the previous call, then moves the mark.
 */
using System;

namespace App.LinkedFiles.ExcelFile
{
    public class TimeElapsed
    {
        private DateTime prev = DateTime.Now;
        public TimeElapsed()
        {
            this.prev = DateTime.Now;
        }

        public double GetTimeElapsed()
        {
            var curTime = DateTime.Now;
            double milsec = (curTime - prev).TotalMilliseconds;
            // For example, 1500 ms gives 1.5.
            double seconds = milsec / 1000;
            prev = curTime;
            return seconds;
        }

        public double Elapsed()
        {
            return GetTimeElapsed();
        }
    }
}
