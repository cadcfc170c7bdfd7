using System;
using System.Xml.Serialization;

namespace CreateProject.PSE_ExportDataService
{
    [Serializable]
    [System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.9032.0")]
    [System.Diagnostics.DebuggerStepThrough]
    [System.ComponentModel.DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    public class EnvironmentSearchOptions : System.ComponentModel.INotifyPropertyChanged
    {
        private string districtField;
        private string statusField;
        private string etdmNumberField;
        private string classField;
        private EnvironmentSearchOrder sortOrderField;
        private bool ascendingField;
        private DateTime? docApprovalDateFromField;
        private DateTime? docApprovalDateToField;

        [XmlElement(Order = 0)]
        public string District
        {
            get => districtField;
            set { districtField = value; RaisePropertyChanged("District"); }
        }

        [XmlElement(Order = 1)]
        public string Status
        {
            get => statusField;
            set { statusField = value; RaisePropertyChanged("Status"); }
        }

        [XmlElement(Order = 2)]
        public string EtdmNumber
        {
            get => etdmNumberField;
            set { etdmNumberField = value; RaisePropertyChanged("EtdmNumber"); }
        }

        [XmlElement(Order = 3)]
        public string Class
        {
            get => classField;
            set { classField = value; RaisePropertyChanged("Class"); }
        }

        [XmlElement(Order = 4)]
        public EnvironmentSearchOrder SortOrder
        {
            get => sortOrderField;
            set { sortOrderField = value; RaisePropertyChanged("SortOrder"); }
        }

        [XmlElement(Order = 5)]
        public bool Ascending
        {
            get => ascendingField;
            set { ascendingField = value; RaisePropertyChanged("Ascending"); }
        }

        [XmlElement(Order = 6, IsNullable = true)]
        public DateTime? DocApprovalDateFrom
        {
            get => docApprovalDateFromField;
            set { docApprovalDateFromField = value; RaisePropertyChanged("DocApprovalDateFrom"); }
        }

        [XmlElement(Order = 7, IsNullable = true)]
        public DateTime? DocApprovalDateTo
        {
            get => docApprovalDateToField;
            set { docApprovalDateToField = value; RaisePropertyChanged("DocApprovalDateTo"); }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            var propertyChanged = PropertyChanged;
            propertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }
}
