/*
 * Running total and call count kept for one named timer by TimerManager.
 */
namespace Common
{
    using System;

    public class TimeRecord
    {
        public string Name { get; set; }
        public TimeSpan Elapsed { get; set; }
        public int Count { get; set; }
    }
}
