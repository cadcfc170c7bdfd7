using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate for call back that tells whether to stop the current processing and to wait for the next one to continue. This callback will never be called if the object is not implementing IDynamicProcessor.
	/// <see cref="DataAccess.ISequencer"/>
	/// </summary>
	/// <param name="rule"></param>
	/// <param name="targets"></param>
	/// <param name="changeEvents"></param>
	/// <param name="waveCount"></param>
	/// <returns></returns>
	public delegate bool CheckStopProcessingRule(object rule, IEnumerable<ObjectChangeInfo> targets,
		IEnumerable<ObjectChangeInfo> changeEvents, int waveCount);
}
