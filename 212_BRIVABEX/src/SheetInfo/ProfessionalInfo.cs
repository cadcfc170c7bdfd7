namespace SheetInfo
{
    /// <summary>
    /// One professional of the "Professionals" worksheet of Professionals.xlsx (LoadProfessionals reads it by column
    /// header): the name, licence and company details the single-sheet form fills its professional boxes from.
    /// </summary>
    public class ProfessionalInfo
    {
        public string Name { get; set; }
        public string LicenseNumber { get; set; }
        public string ProfessionalType { get; set; }
        public string Company { get; set; }
        public string Street { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public string Phone { get; set; }
        public string Fax { get; set; }
    }
}
