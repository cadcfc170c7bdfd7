using System;
using System.Xml.Serialization;

namespace CreateProject.PSE_ExportDataService
{
    [Serializable]
    [System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.9032.0")]
    [System.Diagnostics.DebuggerStepThrough]
    [System.ComponentModel.DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    public class DesignRequestSearchOptions : System.ComponentModel.INotifyPropertyChanged
    {
        private string districtField;
        private string requestTypeField;
        private string statusField;
        private string reviewTypeField;
        private int? internalRequestorIdField;
        private int? externalRequestorIdField;
        private int? internalReviewerIdField;
        private int? externalReviewerIdField;
        private DateTime? submittedDateFromField;
        private DateTime? submittedDateToField;
        private DateTime? dueDateFromField;
        private DateTime? dueDateToField;
        private DateTime? approvedDateFromField;
        private DateTime? approvedDateToField;
        private string designElementsField;
        private bool statewideReviewField;
        private bool fhwaReviewField;
        private DesignRequestSearchOrder sortOrderField;
        private bool ascendingField;
        private string speedField;
        private string reasonField;
        private string manufacturerField;
        private string productField;

        [XmlElement(Order = 0)]
        public string District
        {
            get => districtField;
            set { districtField = value; RaisePropertyChanged("District"); }
        }

        [XmlElement(Order = 1)]
        public string RequestType
        {
            get => requestTypeField;
            set { requestTypeField = value; RaisePropertyChanged("RequestType"); }
        }
        
        [XmlElement(Order = 2)]
        public string Status
        {
            get => statusField;
            set { statusField = value; RaisePropertyChanged("Status"); }
        }

        [XmlElement(Order = 3)]
        public string ReviewType
        {
            get => reviewTypeField;
            set { reviewTypeField = value; RaisePropertyChanged("ReviewType"); }
        }

        [XmlElement(Order = 4, IsNullable = true)]
        public int? InternalRequestorId
        {
            get => internalRequestorIdField;
            set { internalRequestorIdField = value; RaisePropertyChanged("InternalRequestorId"); }
        }

        [XmlElement(Order = 5, IsNullable = true)]
        public int? ExternalRequestorId
        {
            get => externalRequestorIdField;
            set { externalRequestorIdField = value; RaisePropertyChanged("ExternalRequestorId"); }
        }

        [XmlElement(Order = 6, IsNullable = true)]
        public int? InternalReviewerId
        {
            get => internalReviewerIdField;
            set { internalReviewerIdField = value; RaisePropertyChanged("InternalReviewerId"); }
        }

        [XmlElement(Order = 7, IsNullable = true)]
        public int? ExternalReviewerId
        {
            get => externalReviewerIdField;
            set { externalReviewerIdField = value; RaisePropertyChanged("ExternalReviewerId"); }
        }

        [XmlElement(Order = 8, IsNullable = true)]
        public DateTime? SubmittedDateFrom
        {
            get => submittedDateFromField;
            set { submittedDateFromField = value; RaisePropertyChanged("SubmittedDateFrom"); }
        }

        [XmlElement(Order = 9, IsNullable = true)]
        public DateTime? SubmittedDateTo
        {
            get => submittedDateToField;
            set { submittedDateToField = value; RaisePropertyChanged("SubmittedDateTo"); }
        }

        [XmlElement(Order = 10, IsNullable = true)]
        public DateTime? DueDateFrom
        {
            get => dueDateFromField;
            set { dueDateFromField = value; RaisePropertyChanged("DueDateFrom"); }
        }

        [XmlElement(Order = 11, IsNullable = true)]
        public DateTime? DueDateTo
        {
            get => dueDateToField;
            set { dueDateToField = value; RaisePropertyChanged("DueDateTo"); }
        }

        [XmlElement(Order = 12, IsNullable = true)]
        public DateTime? ApprovedDateFrom
        {
            get => approvedDateFromField;
            set { approvedDateFromField = value; RaisePropertyChanged("ApprovedDateFrom"); }
        }

        [XmlElement(Order = 13, IsNullable = true)]
        public DateTime? ApprovedDateTo
        {
            get => approvedDateToField;
            set { approvedDateToField = value; RaisePropertyChanged("ApprovedDateTo"); }
        }

        [XmlElement(Order = 14)]
        public string DesignElements
        {
            get => designElementsField;
            set { designElementsField = value; RaisePropertyChanged("DesignElements"); }
        }

        [XmlElement(Order = 15)]
        public bool StatewideReview
        {
            get => statewideReviewField;
            set { statewideReviewField = value; RaisePropertyChanged("StatewideReview"); }
        }

        [XmlElement(Order = 16)]
        public bool FhwaReview
        {
            get => fhwaReviewField;
            set { fhwaReviewField = value; RaisePropertyChanged("FhwaReview"); }
        }

        [XmlElement(Order = 17)]
        public DesignRequestSearchOrder SortOrder
        {
            get => sortOrderField;
            set { sortOrderField = value; RaisePropertyChanged("SortOrder"); }
        }

        [XmlElement(Order = 18)]
        public bool Ascending
        {
            get => ascendingField;
            set { ascendingField = value; RaisePropertyChanged("Ascending"); }
        }

        [XmlElement(Order = 19)]
        public string Speed
        {
            get => speedField;
            set { speedField = value; RaisePropertyChanged("Speed"); }
        }

        [XmlElement(Order = 20)]
        public string Reason
        {
            get => reasonField;
            set { reasonField = value; RaisePropertyChanged("Reason"); }
        }
        [XmlElement(Order = 21)]
        public string Manufacturer
        {
            get => manufacturerField;
            set {
                manufacturerField = value;
                RaisePropertyChanged("Manufacturer");
            }
        }

        [XmlElement(Order = 22)]
        public string Product
        {
            get => productField;
            set {
                productField = value;
                RaisePropertyChanged("Product");
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            var propertyChanged = PropertyChanged;
            propertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }
}
