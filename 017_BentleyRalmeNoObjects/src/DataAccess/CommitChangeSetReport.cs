/*
 * Describes the outcome of committing a change set as a status plus an optional exception, built
 * only through the two static factories.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    public class CommitChangeSetReport
    {
        public CommitChangeSetStatus Status { get; private set; }
        public System.Exception Exception { get; private set; }
        private CommitChangeSetReport(CommitChangeSetStatus status, System.Exception e)
        {
            Status = status;
            Exception = e;
        }
        public static CommitChangeSetReport Success
        {
            // Creates a new report on each read, with no exception attached.
            get { return new CommitChangeSetReport(CommitChangeSetStatus.Success, null); }
        }
        public static CommitChangeSetReport CreateNewExceptionReport(System.Exception e)
        {
            // Every exception report carries the TransactionCancelled status.
            return new CommitChangeSetReport(CommitChangeSetStatus.TransactionCancelled, e);
        }
    }
}
