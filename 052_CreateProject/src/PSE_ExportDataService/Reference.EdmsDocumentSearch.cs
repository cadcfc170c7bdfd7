namespace CreateProject.PSE_ExportDataService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class EdmsDocumentSearch : ObjectProfile {
        
        private SearchByAttribute searchByField;
        
        private SearchType searchTypeValueField;
        
        private string itemField;
        
        private string itemSegmentField;
        
        private string contractNumberField;
        
        private int documentNumberField;
        
        private int userCreatedField;
        
        private string[] roadwayIdListField;
        
        private string[] projectIdListField;
        
        private string locationField;
        
        private string businessAreaField;
        
        private string groupField;
        
        private string typeField;
        
        private string partialDescriptionField;
        
        private int workScheduleIdField;
        
        private int invoiceIdField;
        
        private int agreementIdField;
        
        private int planIdField;
        
        private int assignmentIdField;
        
        private int subordinationIdField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public SearchByAttribute SearchBy {
            get {
                return this.searchByField;
            }
            set {
                this.searchByField = value;
                this.RaisePropertyChanged("SearchBy");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public SearchType SearchTypeValue {
            get {
                return this.searchTypeValueField;
            }
            set {
                this.searchTypeValueField = value;
                this.RaisePropertyChanged("SearchTypeValue");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
                this.RaisePropertyChanged("Item");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string ItemSegment {
            get {
                return this.itemSegmentField;
            }
            set {
                this.itemSegmentField = value;
                this.RaisePropertyChanged("ItemSegment");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string ContractNumber {
            get {
                return this.contractNumberField;
            }
            set {
                this.contractNumberField = value;
                this.RaisePropertyChanged("ContractNumber");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public int DocumentNumber {
            get {
                return this.documentNumberField;
            }
            set {
                this.documentNumberField = value;
                this.RaisePropertyChanged("DocumentNumber");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public int UserCreated {
            get {
                return this.userCreatedField;
            }
            set {
                this.userCreatedField = value;
                this.RaisePropertyChanged("UserCreated");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=7)]
        public string[] RoadwayIdList {
            get {
                return this.roadwayIdListField;
            }
            set {
                this.roadwayIdListField = value;
                this.RaisePropertyChanged("RoadwayIdList");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=8)]
        public string[] ProjectIdList {
            get {
                return this.projectIdListField;
            }
            set {
                this.projectIdListField = value;
                this.RaisePropertyChanged("ProjectIdList");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string Location {
            get {
                return this.locationField;
            }
            set {
                this.locationField = value;
                this.RaisePropertyChanged("Location");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public string BusinessArea {
            get {
                return this.businessAreaField;
            }
            set {
                this.businessAreaField = value;
                this.RaisePropertyChanged("BusinessArea");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string Group {
            get {
                return this.groupField;
            }
            set {
                this.groupField = value;
                this.RaisePropertyChanged("Group");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public string Type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
                this.RaisePropertyChanged("Type");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string PartialDescription {
            get {
                return this.partialDescriptionField;
            }
            set {
                this.partialDescriptionField = value;
                this.RaisePropertyChanged("PartialDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public int WorkScheduleId {
            get {
                return this.workScheduleIdField;
            }
            set {
                this.workScheduleIdField = value;
                this.RaisePropertyChanged("WorkScheduleId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public int InvoiceId {
            get {
                return this.invoiceIdField;
            }
            set {
                this.invoiceIdField = value;
                this.RaisePropertyChanged("InvoiceId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public int AgreementId {
            get {
                return this.agreementIdField;
            }
            set {
                this.agreementIdField = value;
                this.RaisePropertyChanged("AgreementId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public int PlanId {
            get {
                return this.planIdField;
            }
            set {
                this.planIdField = value;
                this.RaisePropertyChanged("PlanId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public int AssignmentId {
            get {
                return this.assignmentIdField;
            }
            set {
                this.assignmentIdField = value;
                this.RaisePropertyChanged("AssignmentId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public int SubordinationId {
            get {
                return this.subordinationIdField;
            }
            set {
                this.subordinationIdField = value;
                this.RaisePropertyChanged("SubordinationId");
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class EdmsDocumentId : Poco {
        
        private int numberField;
        
        private string locationField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int Number {
            get {
                return this.numberField;
            }
            set {
                this.numberField = value;
                this.RaisePropertyChanged("Number");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Location {
            get {
                return this.locationField;
            }
            set {
                this.locationField = value;
                this.RaisePropertyChanged("Location");
            }
        }
    }
}
