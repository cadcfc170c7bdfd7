namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// The answer of a selection criteria to an object: whether it is accepted, and the message telling why not.
    /// </summary>
    public class ObjectSelectionCriteriaResponse
    {
        public ObjectSelectionCriteriaResponse(bool accepted, string rejectMessage)
        {
            Accepted = accepted;
            RejectMessage = rejectMessage;
        }

        public bool Accepted { get; }

        public string RejectMessage { get; }
    }
}
