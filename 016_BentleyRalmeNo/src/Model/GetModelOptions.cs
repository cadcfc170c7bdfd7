namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Chooses what GetCivilModel does when no CivilModel exists; each property returns a new
    /// instance.
    /// </summary>
    public class GetModelOptions
    {
        internal ModelAbsenceOption AbsenceOption { get; private set; }

        private GetModelOptions(ModelAbsenceOption absenceOption)
        {
            this.AbsenceOption = absenceOption;
        }

        /// <summary>
        /// It will assert when the Model doen't exists.
        /// </summary>
        public static GetModelOptions CheckIfExist { get { return new GetModelOptions(ModelAbsenceOption.Error); } }

        /// <summary>
        /// The model might not exist.
        /// </summary>
        public static GetModelOptions AllowDoNotExist { get { return new GetModelOptions(ModelAbsenceOption.OK); } }

        /// <summary>
        /// Will create the object if it doesn't exist.
        /// </summary>
        public static GetModelOptions CreateIfNotExist { get { return new GetModelOptions(ModelAbsenceOption.CreateNew); } }

        /// <summary>
        /// Will create the object if it doesn't exist and if the object space is not read only.
        /// </summary>
        /// <returns></returns>
        public static GetModelOptions CreateIfNotExistAndNotReadOnly() { return new GetModelOptions(ModelAbsenceOption.CreateNewIfNotReadOnly); }
    }
}
