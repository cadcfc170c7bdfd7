/*
 * Abstract contract for reporting long-running work: starting and stopping, status text, current
 * and maximum progress values, and cancellation that callers can allow, request, check and reset.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class ProgressController
    {
        public abstract void StartProgress();
        public abstract void SetProgressStatus(string statusMessage);
        public abstract void SetProgressValue(int newValue);
        public abstract void SetMaxProgressValue(int maxValue);

        public abstract bool AllowCancel { get; set; }
        public abstract bool Cancelled { get; }
        public abstract void CancelProgress();
        public abstract void ResetCancel();

        public abstract bool InProgress { get; }
        public abstract void StopProgress();
    }
}
