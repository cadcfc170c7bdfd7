/*
 * A stopwatch that starts on construction and, when disposed, stops and hands its name and elapsed
 * time to the LogElapsedTime delegate, so a using block can be timed.
 */
using System;
using System.Diagnostics;
using System.Timers;
namespace Common
{
    public class NamedTimer : Stopwatch, IDisposable
    {
        private string Name { get; set; }

        private bool disposedValue = false;

        public LogElapsedTimeDelegate LogElapsedTime;

        public NamedTimer(string name)
        {
            Name = name;
            Start();
        }
      
        ~NamedTimer()
        {
        }


        protected virtual void Dispose(bool disposing)
        {
            // The flag makes a second Dispose call do nothing, so the time is reported at most
            // once; with no delegate set, nothing is reported.
            if (!disposedValue)
            {
                if (disposing)
                {
                    Stop();
                    LogElapsedTime?.Invoke(Name, this.Elapsed);
                }

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
        }

    }
}
