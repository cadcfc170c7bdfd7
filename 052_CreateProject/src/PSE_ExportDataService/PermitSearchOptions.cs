using System;
using System.Xml.Serialization;

namespace CreateProject.PSE_ExportDataService
{
    [Serializable]
    [System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.9032.0")]
    [System.Diagnostics.DebuggerStepThrough]
    [System.ComponentModel.DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    public class PermitSearchOptions : System.ComponentModel.INotifyPropertyChanged
    {
        private string districtField;
        private string agencyPermitIdField;
        private string permitTypeField;
        private string permitStatusField;
        private bool mitigationExistsField;
        private string mitigationTypeField;
        private DateTime? expirationDateFromField;
        private DateTime? expirationDateToField;
        private DateTime? issuedDateFromField;
        private DateTime? issuedDateToField;
        private DateTime? applicationDateFromField;
        private DateTime? applicationDateToField;
        private int? authorizingAgencyField;
        private int? drainageEngineerField;
        private PermitSearchOrder sortOrderField;
        private bool ascendingField;

        [XmlElement(Order = 0)]
        public string District
        {
            get => districtField;
            set { districtField = value; RaisePropertyChanged("District"); }
        }

        [XmlElement(Order = 1)]
        public string AgencyPermitId
        {
            get => agencyPermitIdField;
            set { agencyPermitIdField = value; RaisePropertyChanged("AgencyPermitId"); }
        }

        [XmlElement(Order = 2)]
        public string PermitType
        {
            get => permitTypeField;
            set { permitTypeField = value; RaisePropertyChanged("PermitType"); }
        }

        [XmlElement(Order = 3)]
        public string PermitStatus
        {
            get => permitStatusField;
            set { permitStatusField = value; RaisePropertyChanged("PermitStatus"); }
        }

        [XmlElement(Order = 4)]
        public bool MitigationExists
        {
            get => mitigationExistsField;
            set { mitigationExistsField = value; RaisePropertyChanged("MitigationExists"); }
        }

        [XmlElement(Order = 5)]
        public string MitigationType
        {
            get => mitigationTypeField;
            set { mitigationTypeField = value; RaisePropertyChanged("MitigationType"); }
        }

        [XmlElement(Order = 6, IsNullable = true)]
        public DateTime? ExpirationDateFrom
        {
            get => expirationDateFromField;
            set { expirationDateFromField = value; RaisePropertyChanged("ExpirationDateFrom"); }
        }

        [XmlElement(Order = 7, IsNullable = true)]
        public DateTime? ExpirationDateTo
        {
            get => expirationDateToField;
            set { expirationDateToField = value; RaisePropertyChanged("ExpirationDateTo"); }
        }

        [XmlElement(Order = 8, IsNullable = true)]
        public DateTime? IssuedDateFrom
        {
            get => issuedDateFromField;
            set { issuedDateFromField = value; RaisePropertyChanged("IssuedDateFrom"); }
        }

        [XmlElement(Order = 9, IsNullable = true)]
        public DateTime? IssuedDateTo
        {
            get => issuedDateToField;
            set { issuedDateToField = value; RaisePropertyChanged("IssuedDateTo"); }
        }

        [XmlElement(Order = 10, IsNullable = true)]
        public DateTime? ApplicationDateFrom
        {
            get => applicationDateFromField;
            set { applicationDateFromField = value; RaisePropertyChanged("ApplicationDateFrom"); }
        }

        [XmlElement(Order = 11, IsNullable = true)]
        public DateTime? ApplicationDateTo
        {
            get => applicationDateToField;
            set { applicationDateToField = value; RaisePropertyChanged("ApplicationDateTo"); }
        }

        [XmlElement(Order = 12, IsNullable = true)]
        public int? AuthorizingAgency
        {
            get => authorizingAgencyField;
            set { authorizingAgencyField = value; RaisePropertyChanged("AuthorizingAgency"); }
        }

        [XmlElement(Order = 13, IsNullable = true)]
        public int? DrainageEngineer
        {
            get => drainageEngineerField;
            set { drainageEngineerField = value; RaisePropertyChanged("DrainageEngineer"); }
        }

        [XmlElement(Order = 14)]
        public PermitSearchOrder SortOrder
        {
            get => sortOrderField;
            set { sortOrderField = value; RaisePropertyChanged("SortOrder"); }
        }

        [XmlElement(Order = 15)]
        public bool Ascending
        {
            get => ascendingField;
            set { ascendingField = value; RaisePropertyChanged("Ascending"); }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            var propertyChanged = PropertyChanged;
            propertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }
}
