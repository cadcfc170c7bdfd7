namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// completion bar
    /// </summary>
    public interface ICompletionBar
        {
        /// <summary>
        /// Sets the percentage (from 0 to 100) as to its progress.
        /// </summary>
        int Percent { get; set; }

        /// <summary>
        /// Title of the completion bar.
        /// </summary>
        string Title { get; set; }

        /// <summary>
        /// Sets the message in the completion bar.
        /// </summary>
        /// <param name="message"></param>
        void DisplayMessage (string message);

        /// <summary>
        /// Queries the completion bar to see if the user has clicked the STOP button to cancel.
        /// </summary>
        /// <returns></returns>
        bool CheckStop ();

        /// <summary>
        /// Close the completion bar.
        /// </summary>
        void Close ();
        }

    }
