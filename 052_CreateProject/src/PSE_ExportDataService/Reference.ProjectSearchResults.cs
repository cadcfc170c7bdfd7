namespace CreateProject.PSE_ExportDataService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class ProjectPhaseFinancialResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string phaseGroupField;
        
        private string phaseTypeField;
        
        private string sequenceField;
        
        private string fundCodeField;
        
        private string fundTypeField;
        
        private string fundTypeDescriptionField;
        
        private string descriptionField;
        
        private decimal amountField;
        
        private decimal estimatedAmountField;
        
        private decimal pDCAmountField;
        
        private string fiscalYearField;
        
        private string federalAidField;
        
        private decimal rawAmountField;
        
        private decimal rawEstimatedAmountField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string PhaseGroup {
            get {
                return this.phaseGroupField;
            }
            set {
                this.phaseGroupField = value;
                this.RaisePropertyChanged("PhaseGroup");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string PhaseType {
            get {
                return this.phaseTypeField;
            }
            set {
                this.phaseTypeField = value;
                this.RaisePropertyChanged("PhaseType");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string Sequence {
            get {
                return this.sequenceField;
            }
            set {
                this.sequenceField = value;
                this.RaisePropertyChanged("Sequence");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string FundCode {
            get {
                return this.fundCodeField;
            }
            set {
                this.fundCodeField = value;
                this.RaisePropertyChanged("FundCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string FundType {
            get {
                return this.fundTypeField;
            }
            set {
                this.fundTypeField = value;
                this.RaisePropertyChanged("FundType");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string FundTypeDescription {
            get {
                return this.fundTypeDescriptionField;
            }
            set {
                this.fundTypeDescriptionField = value;
                this.RaisePropertyChanged("FundTypeDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
                this.RaisePropertyChanged("Description");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public decimal Amount {
            get {
                return this.amountField;
            }
            set {
                this.amountField = value;
                this.RaisePropertyChanged("Amount");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public decimal EstimatedAmount {
            get {
                return this.estimatedAmountField;
            }
            set {
                this.estimatedAmountField = value;
                this.RaisePropertyChanged("EstimatedAmount");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public decimal PDCAmount {
            get {
                return this.pDCAmountField;
            }
            set {
                this.pDCAmountField = value;
                this.RaisePropertyChanged("PDCAmount");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public string FiscalYear {
            get {
                return this.fiscalYearField;
            }
            set {
                this.fiscalYearField = value;
                this.RaisePropertyChanged("FiscalYear");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string FederalAid {
            get {
                return this.federalAidField;
            }
            set {
                this.federalAidField = value;
                this.RaisePropertyChanged("FederalAid");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public decimal RawAmount {
            get {
                return this.rawAmountField;
            }
            set {
                this.rawAmountField = value;
                this.RaisePropertyChanged("RawAmount");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public decimal RawEstimatedAmount {
            get {
                return this.rawEstimatedAmountField;
            }
            set {
                this.rawEstimatedAmountField = value;
                this.RaisePropertyChanged("RawEstimatedAmount");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class ContractResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string idField;
        
        private string descriptionField;
        
        private System.DateTime executionDateField;
        
        private System.DateTime beginDateField;
        
        private System.DateTime endDateField;
        
        private decimal currentAmountField;
        
        private string statusField;
        
        private string dataSourceField;
        
        private string primaryFinancialProjIdField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("Id");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
                this.RaisePropertyChanged("Description");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public System.DateTime ExecutionDate {
            get {
                return this.executionDateField;
            }
            set {
                this.executionDateField = value;
                this.RaisePropertyChanged("ExecutionDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public System.DateTime BeginDate {
            get {
                return this.beginDateField;
            }
            set {
                this.beginDateField = value;
                this.RaisePropertyChanged("BeginDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public System.DateTime EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
                this.RaisePropertyChanged("EndDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public decimal CurrentAmount {
            get {
                return this.currentAmountField;
            }
            set {
                this.currentAmountField = value;
                this.RaisePropertyChanged("CurrentAmount");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
                this.RaisePropertyChanged("Status");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string DataSource {
            get {
                return this.dataSourceField;
            }
            set {
                this.dataSourceField = value;
                this.RaisePropertyChanged("DataSource");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string PrimaryFinancialProjId {
            get {
                return this.primaryFinancialProjIdField;
            }
            set {
                this.primaryFinancialProjIdField = value;
                this.RaisePropertyChanged("PrimaryFinancialProjId");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class ProjectSearchResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private decimal tFloatField;
        
        private string uniqueIdField;
        
        private string fundCodeField;
        
        private string reportStatusField;
        
        private string countyNameField;
        
        private string bridgeCountyField;
        
        private string bridgeSequenceField;
        
        private string itemField;
        
        private string itemSegmentField;
        
        private string projectManagerField;
        
        private StaffMemberResult primaryProjectManagerInfoField;
        
        private string countyField;
        
        private string contractClassField;
        
        private string managingDistrictField;
        
        private string wpManagerField;
        
        private string projectDescriptionField;
        
        private string statusField;
        
        private string statusDescriptionField;
        
        private string workMixDescriptionField;
        
        private string districtCodeField;
        
        private string wpManagerNameField;
        
        private int pseeVersionField;
        
        private string productionDateField;
        
        private string lettingDateField;
        
        private string plansToTallahasseeDateField;
        
        private ContractListResult contractsField;
        
        private string agencyNamesField;
        
        private bool stateFundedField;
        
        private bool federallyFundedField;
        
        private bool locallyFundedField;
        
        private System.Nullable<decimal> workLengthField;
        
        private System.Nullable<decimal> projectLengthField;
        
        private string itemSegmentCommentsField;
        
        private System.Nullable<decimal> committedPh52FundsField;
        
        private System.Nullable<decimal> estimatedPh52FundsField;
        
        private System.Nullable<decimal> pDCPh52FundsField;
        
        private ProjectPhaseFinancialResult[] projectPhaseFinancialsField;
        
        private ProjectLinkLocationListResult locationsField;
        
        private SegmentGroupListResult segmentGroupsField;
        
        private string finalPlansProcessingCommentTextField;
        
        private System.Nullable<int> passScoreField;
        
        private string workMixCodeField;
        
        private string contractClassDescriptionField;
        
        private string workMixDescriptionOnlyField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public decimal TFloat {
            get {
                return this.tFloatField;
            }
            set {
                this.tFloatField = value;
                this.RaisePropertyChanged("TFloat");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string UniqueId {
            get {
                return this.uniqueIdField;
            }
            set {
                this.uniqueIdField = value;
                this.RaisePropertyChanged("UniqueId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string FundCode {
            get {
                return this.fundCodeField;
            }
            set {
                this.fundCodeField = value;
                this.RaisePropertyChanged("FundCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string ReportStatus {
            get {
                return this.reportStatusField;
            }
            set {
                this.reportStatusField = value;
                this.RaisePropertyChanged("ReportStatus");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string CountyName {
            get {
                return this.countyNameField;
            }
            set {
                this.countyNameField = value;
                this.RaisePropertyChanged("CountyName");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string BridgeCounty {
            get {
                return this.bridgeCountyField;
            }
            set {
                this.bridgeCountyField = value;
                this.RaisePropertyChanged("BridgeCounty");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string BridgeSequence {
            get {
                return this.bridgeSequenceField;
            }
            set {
                this.bridgeSequenceField = value;
                this.RaisePropertyChanged("BridgeSequence");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string ProjectManager {
            get {
                return this.projectManagerField;
            }
            set {
                this.projectManagerField = value;
                this.RaisePropertyChanged("ProjectManager");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public StaffMemberResult PrimaryProjectManagerInfo {
            get {
                return this.primaryProjectManagerInfoField;
            }
            set {
                this.primaryProjectManagerInfoField = value;
                this.RaisePropertyChanged("PrimaryProjectManagerInfo");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string County {
            get {
                return this.countyField;
            }
            set {
                this.countyField = value;
                this.RaisePropertyChanged("County");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public string ContractClass {
            get {
                return this.contractClassField;
            }
            set {
                this.contractClassField = value;
                this.RaisePropertyChanged("ContractClass");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string ManagingDistrict {
            get {
                return this.managingDistrictField;
            }
            set {
                this.managingDistrictField = value;
                this.RaisePropertyChanged("ManagingDistrict");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public string WpManager {
            get {
                return this.wpManagerField;
            }
            set {
                this.wpManagerField = value;
                this.RaisePropertyChanged("WpManager");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public string ProjectDescription {
            get {
                return this.projectDescriptionField;
            }
            set {
                this.projectDescriptionField = value;
                this.RaisePropertyChanged("ProjectDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
                this.RaisePropertyChanged("Status");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string StatusDescription {
            get {
                return this.statusDescriptionField;
            }
            set {
                this.statusDescriptionField = value;
                this.RaisePropertyChanged("StatusDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public string WorkMixDescription {
            get {
                return this.workMixDescriptionField;
            }
            set {
                this.workMixDescriptionField = value;
                this.RaisePropertyChanged("WorkMixDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public string DistrictCode {
            get {
                return this.districtCodeField;
            }
            set {
                this.districtCodeField = value;
                this.RaisePropertyChanged("DistrictCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public string WpManagerName {
            get {
                return this.wpManagerNameField;
            }
            set {
                this.wpManagerNameField = value;
                this.RaisePropertyChanged("WpManagerName");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=21)]
        public int PseeVersion {
            get {
                return this.pseeVersionField;
            }
            set {
                this.pseeVersionField = value;
                this.RaisePropertyChanged("PseeVersion");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=22)]
        public string ProductionDate {
            get {
                return this.productionDateField;
            }
            set {
                this.productionDateField = value;
                this.RaisePropertyChanged("ProductionDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public string LettingDate {
            get {
                return this.lettingDateField;
            }
            set {
                this.lettingDateField = value;
                this.RaisePropertyChanged("LettingDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public string PlansToTallahasseeDate {
            get {
                return this.plansToTallahasseeDateField;
            }
            set {
                this.plansToTallahasseeDateField = value;
                this.RaisePropertyChanged("PlansToTallahasseeDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=25)]
        public ContractListResult Contracts {
            get {
                return this.contractsField;
            }
            set {
                this.contractsField = value;
                this.RaisePropertyChanged("Contracts");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=26)]
        public string AgencyNames {
            get {
                return this.agencyNamesField;
            }
            set {
                this.agencyNamesField = value;
                this.RaisePropertyChanged("AgencyNames");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=27)]
        public bool StateFunded {
            get {
                return this.stateFundedField;
            }
            set {
                this.stateFundedField = value;
                this.RaisePropertyChanged("StateFunded");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=28)]
        public bool FederallyFunded {
            get {
                return this.federallyFundedField;
            }
            set {
                this.federallyFundedField = value;
                this.RaisePropertyChanged("FederallyFunded");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=29)]
        public bool LocallyFunded {
            get {
                return this.locallyFundedField;
            }
            set {
                this.locallyFundedField = value;
                this.RaisePropertyChanged("LocallyFunded");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=30)]
        public System.Nullable<decimal> WorkLength {
            get {
                return this.workLengthField;
            }
            set {
                this.workLengthField = value;
                this.RaisePropertyChanged("WorkLength");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=31)]
        public System.Nullable<decimal> ProjectLength {
            get {
                return this.projectLengthField;
            }
            set {
                this.projectLengthField = value;
                this.RaisePropertyChanged("ProjectLength");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=32)]
        public string ItemSegmentComments {
            get {
                return this.itemSegmentCommentsField;
            }
            set {
                this.itemSegmentCommentsField = value;
                this.RaisePropertyChanged("ItemSegmentComments");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=33)]
        public System.Nullable<decimal> CommittedPh52Funds {
            get {
                return this.committedPh52FundsField;
            }
            set {
                this.committedPh52FundsField = value;
                this.RaisePropertyChanged("CommittedPh52Funds");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=34)]
        public System.Nullable<decimal> EstimatedPh52Funds {
            get {
                return this.estimatedPh52FundsField;
            }
            set {
                this.estimatedPh52FundsField = value;
                this.RaisePropertyChanged("EstimatedPh52Funds");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=35)]
        public System.Nullable<decimal> PDCPh52Funds {
            get {
                return this.pDCPh52FundsField;
            }
            set {
                this.pDCPh52FundsField = value;
                this.RaisePropertyChanged("PDCPh52Funds");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=36)]
        public ProjectPhaseFinancialResult[] ProjectPhaseFinancials {
            get {
                return this.projectPhaseFinancialsField;
            }
            set {
                this.projectPhaseFinancialsField = value;
                this.RaisePropertyChanged("ProjectPhaseFinancials");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=37)]
        public ProjectLinkLocationListResult Locations {
            get {
                return this.locationsField;
            }
            set {
                this.locationsField = value;
                this.RaisePropertyChanged("Locations");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=38)]
        public SegmentGroupListResult SegmentGroups {
            get {
                return this.segmentGroupsField;
            }
            set {
                this.segmentGroupsField = value;
                this.RaisePropertyChanged("SegmentGroups");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=39)]
        public string FinalPlansProcessingCommentText {
            get {
                return this.finalPlansProcessingCommentTextField;
            }
            set {
                this.finalPlansProcessingCommentTextField = value;
                this.RaisePropertyChanged("FinalPlansProcessingCommentText");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=40)]
        public System.Nullable<int> PassScore {
            get {
                return this.passScoreField;
            }
            set {
                this.passScoreField = value;
                this.RaisePropertyChanged("PassScore");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=41)]
        public string WorkMixCode {
            get {
                return this.workMixCodeField;
            }
            set {
                this.workMixCodeField = value;
                this.RaisePropertyChanged("WorkMixCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=42)]
        public string ContractClassDescription {
            get {
                return this.contractClassDescriptionField;
            }
            set {
                this.contractClassDescriptionField = value;
                this.RaisePropertyChanged("ContractClassDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=43)]
        public string WorkMixDescriptionOnly {
            get {
                return this.workMixDescriptionOnlyField;
            }
            set {
                this.workMixDescriptionOnlyField = value;
                this.RaisePropertyChanged("WorkMixDescriptionOnly");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(RtmSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProjectThreadSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SurveyWorkOrderSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(DesignApprovalRequestSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EnvironmentalComplianceSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PermitSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PseeCommitmentSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ScopeChangeRequestSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EstimateChangeRequestSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ChangeRequestSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProjectFactSheetListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(TviVendorListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProjectSearchLimitedListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EdmsDocumentListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PseeDocumentListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SegmentGroupListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProjectLinkLocationListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ContractListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProjectSearchListResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProjectStatusListResult))]
    public partial class ListResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int startingRecordNumberField;
        
        private int numberOfRecordsRetrievedField;
        
        private int totalRecordsInSearchField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int StartingRecordNumber {
            get {
                return this.startingRecordNumberField;
            }
            set {
                this.startingRecordNumberField = value;
                this.RaisePropertyChanged("StartingRecordNumber");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public int NumberOfRecordsRetrieved {
            get {
                return this.numberOfRecordsRetrievedField;
            }
            set {
                this.numberOfRecordsRetrievedField = value;
                this.RaisePropertyChanged("NumberOfRecordsRetrieved");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int TotalRecordsInSearch {
            get {
                return this.totalRecordsInSearchField;
            }
            set {
                this.totalRecordsInSearchField = value;
                this.RaisePropertyChanged("TotalRecordsInSearch");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
