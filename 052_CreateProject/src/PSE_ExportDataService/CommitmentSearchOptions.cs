using System;
using System.Xml.Serialization;

namespace CreateProject.PSE_ExportDataService
{
    [Serializable]
    [System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.9032.0")]
    [System.Diagnostics.DebuggerStepThrough]
    [System.ComponentModel.DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    public class CommitmentSearchOptions : System.ComponentModel.INotifyPropertyChanged
    {
        private string commitmentSourceField;
        private string districtField;
        private string statusField;
        private DateTime? madeDateFromField;
        private DateTime? madeDateToField;
        private int? madeToIdField;
        private int? authorizedByIdField;
        private string rwmsMadeToField;
        private CommitmentSearchOrder sortOrderField;
        private bool ascendingField;
        private string disciplineField;
        private DateTime? createdDateFromField;
        private DateTime? createdDateToField;
        private DateTime? fulfillmentDateFromField;
        private DateTime? fulfillmentDateToField;
        private DateTime? approvedDateFromField;
        private DateTime? approvedDateToField;
        private DateTime? dueDateFromField;
        private DateTime? dueDateToField;
        private DateTime? disciplineTransferDateFromField;
        private DateTime? disciplineTransferDateToField;
        private int? disciplineProjectManagerIdField;

        [XmlElement(Order = 0)]
        public string CommitmentSource
        {
            get => commitmentSourceField;
            set { commitmentSourceField = value; RaisePropertyChanged("CommitmentSource"); }
        }

        [XmlElement(Order = 1)]
        public string District
        {
            get => districtField;
            set { districtField = value; RaisePropertyChanged("District"); }
        }

        [XmlElement(Order = 2)]
        public string Status
        {
            get => statusField;
            set { statusField = value; RaisePropertyChanged("Status"); }
        }

        [XmlElement(Order = 3, IsNullable = true)]
        public DateTime? MadeDateFrom
        {
            get => madeDateFromField;
            set { madeDateFromField = value; RaisePropertyChanged("MadeDateFrom"); }
        }

        [XmlElement(Order = 4, IsNullable = true)]
        public DateTime? MadeDateTo
        {
            get => madeDateToField;
            set { madeDateToField = value; RaisePropertyChanged("MadeDateTo"); }
        }

        [XmlElement(Order = 5, IsNullable = true)]
        public int? MadeToId
        {
            get => madeToIdField;
            set { madeToIdField = value; RaisePropertyChanged("MadeToId"); }
        }

        [XmlElement(Order = 6, IsNullable = true)]
        public int? AuthorizedById
        {
            get => authorizedByIdField;
            set { authorizedByIdField = value; RaisePropertyChanged("AuthorizedById"); }
        }

        [XmlElement(Order = 7)]
        public string RwmsMadeTo
        {
            get => rwmsMadeToField;
            set { rwmsMadeToField = value; RaisePropertyChanged("RwmsMadeTo"); }
        }

        [XmlElement(Order = 8)]
        public CommitmentSearchOrder SortOrder
        {
            get => sortOrderField;
            set { sortOrderField = value; RaisePropertyChanged("SortOrder"); }
        }

        [XmlElement(Order = 9)]
        public bool Ascending
        {
            get => ascendingField;
            set { ascendingField = value; RaisePropertyChanged("Ascending"); }
        }

        [XmlElement(Order = 10)]
        public string Discipline
        {
            get => disciplineField;
            set { disciplineField = value; RaisePropertyChanged("Discipline"); }
        }

        [XmlElement(Order = 11, IsNullable = true)]
        public DateTime? CreatedDateFrom
        {
            get => createdDateFromField;
            set { createdDateFromField = value; RaisePropertyChanged("CreatedDateFrom"); }
        }

        [XmlElement(Order = 12, IsNullable = true)]
        public DateTime? CreatedDateTo
        {
            get => createdDateToField;
            set { createdDateToField = value; RaisePropertyChanged("CreatedDateTo"); }
        }

        [XmlElement(Order = 13, IsNullable = true)]
        public DateTime? FulfillmentDateFrom
        {
            get => fulfillmentDateFromField;
            set { fulfillmentDateFromField = value; RaisePropertyChanged("FulfillmentDateFrom"); }
        }

        [XmlElement(Order = 14, IsNullable = true)]
        public DateTime? FulfillmentDateTo
        {
            get => fulfillmentDateToField;
            set { fulfillmentDateToField = value; RaisePropertyChanged("FulfillmentDateTo"); }
        }

        [XmlElement(Order = 15, IsNullable = true)]
        public DateTime? ApprovedDateFrom
        {
            get => approvedDateFromField;
            set { approvedDateFromField = value; RaisePropertyChanged("ApprovedDateFrom"); }
        }

        [XmlElement(Order = 16, IsNullable = true)]
        public DateTime? ApprovedDateTo
        {
            get => approvedDateToField;
            set { approvedDateToField = value; RaisePropertyChanged("ApprovedDateTo"); }
        }

        [XmlElement(Order = 17, IsNullable = true)]
        public DateTime? DueDateFrom
        {
            get => dueDateFromField;
            set { dueDateFromField = value; RaisePropertyChanged("DueDateFrom"); }
        }

        [XmlElement(Order = 18, IsNullable = true)]
        public DateTime? DueDateTo
        {
            get => dueDateToField;
            set { dueDateToField = value; RaisePropertyChanged("DueDateTo"); }
        }

        [XmlElement(Order = 19, IsNullable = true)]
        public DateTime? DisciplineTransferDateFrom
        {
            get => disciplineTransferDateFromField;
            set { disciplineTransferDateFromField = value; RaisePropertyChanged("DisciplineTransferDateFrom"); }
        }

        [XmlElement(Order = 20, IsNullable = true)]
        public DateTime? DisciplineTransferDateTo
        {
            get => disciplineTransferDateToField;
            set { disciplineTransferDateToField = value; RaisePropertyChanged("DisciplineTransferDateTo"); }
        }

        [XmlElement(Order = 21, IsNullable = true)]
        public int? DisciplineProjectManagerId
        {
            get => disciplineProjectManagerIdField;
            set { disciplineProjectManagerIdField = value; RaisePropertyChanged("DisciplineProjectManagerId"); }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            var propertyChanged = PropertyChanged;
            propertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }
}
