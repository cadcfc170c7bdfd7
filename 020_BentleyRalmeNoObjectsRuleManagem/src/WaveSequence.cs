using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// A helper class for cycle detection: checks when a Wave is similar to a previous wave
  /// </summary>
  class WaveSequence
  {
    private List<WaveDescriptor> m_waveSequence = new List<WaveDescriptor>();

    /// <summary>
    /// -1 means no match is being followed; otherwise it is the position in m_waveSequence that the
    /// next wave must equal.
    /// </summary>
    private int m_indexInSequence = -1;
    private int m_numberOfSequences = 0;

    int m_waveCount = 0;

    /// <summary>
    /// Send a new wave
    /// </summary>
    /// <param name="changes"></param>
    /// <returns>true if a cycle was detected</returns>
    public bool AddWave (IEnumerable<ObjectChangeInfo> changes)
    {
      m_waveCount++;

      WaveDescriptor wave = new WaveDescriptor(changes);
      // Empty waves leave the matching state untouched, so they cannot break or extend a detected
      // repetition.
      if (wave.Count == 0)
      {
        // ignore the empty wave
        return false;
      }

      if (m_indexInSequence != -1)
      {
        m_indexInSequence++;
        // Wrapping past the end means the whole stored sequence was replayed once more, e.g. waves
        // A,B,A,B,A,B count full repetitions of A,B.
        if (m_indexInSequence == m_waveSequence.Count)
        {
          // after a sequence match, a cycle was detected
          m_indexInSequence = 0;
          m_numberOfSequences++;
        }
        if (!m_waveSequence[m_indexInSequence].Equals(wave))
        {
          // the match in the sequence was broken, reset
          m_indexInSequence = -1;
          m_numberOfSequences = 0;
          m_waveSequence.Clear();
        }
      }

      else
      {
        // IndexOf relies on WaveDescriptor.Equals; a hit starts following the stored sequence from
        // that wave.
        int idx = m_waveSequence.IndexOf(wave);
        if (idx == -1)
        {
          m_waveSequence.Add(wave);
        }
        else
        {
          m_indexInSequence = 0;
          if (idx > 0) // keep the first occurrence
          {
            // Drops waves before the repeated one so the stored sequence begins at the start of
            // the loop.
            m_waveSequence.RemoveRange(0, idx);
          }
        }
      }

      // A cycle is reported only after more than five complete replays of the stored sequence.
      return m_numberOfSequences > 5;
    }
    

    public int WaveCount
    {
      get
      {
        return m_waveCount;
      }
    }


  }
}
