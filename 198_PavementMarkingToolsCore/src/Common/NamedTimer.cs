using System;
using System.Diagnostics;

namespace Common
{
  /// <summary>
  /// Starts timing when constructed; Dispose stops it and reports the elapsed time through
  /// LogElapsedTime, if one is set.
  /// </summary>
  public class NamedTimer : Stopwatch, IDisposable
  {
    public LogElapsedTimeDelegate LogElapsedTime;
    private string Name { get; set; }

    public NamedTimer(string name)
    {
      Name = name;
      Start();
    }

    /// <summary>
    /// The finalizer does nothing, so a timer that is never disposed never reports.
    /// </summary>
    ~NamedTimer()
    { }

    private bool disposedValue = false; // To detect redundant calls

    protected virtual void Dispose(bool disposing)
    {
      // Reports at most once even when Dispose is called repeatedly.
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

    // This code added to correctly implement the disposable pattern.
    public void Dispose()
    {
      // Do not change this code. Put cleanup code in Dispose(bool disposing) above.
      Dispose(true);
    }
  }
}
