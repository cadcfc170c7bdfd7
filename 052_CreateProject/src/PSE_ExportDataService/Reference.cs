#pragma warning disable 1591

namespace CreateProject.PSE_ExportDataService {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class ChangeRequestSearchOptions : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string districtField;
        
        private string statusField;
        
        private string reasonField;
        
        private string requestTypeField;
        
        private System.Nullable<int> requestorIdField;
        
        private System.Nullable<int> completerIdField;
        
        private System.Nullable<System.DateTime> createdDateFromField;
        
        private System.Nullable<System.DateTime> createdDateToField;
        
        private System.Nullable<System.DateTime> submittedDateFromField;
        
        private System.Nullable<System.DateTime> submittedDateToField;
        
        private System.Nullable<System.DateTime> dueDateFromField;
        
        private System.Nullable<System.DateTime> dueDateToField;
        
        private System.Nullable<System.DateTime> completedDateFromField;
        
        private System.Nullable<System.DateTime> completedDateToField;
        
        private System.Nullable<int> fundingFiscalYearFromField;
        
        private System.Nullable<int> fundingFiscalYearToField;
        
        private bool scheduleRequestsWithCommentsIncludedField;
        
        private bool scheduleRequestsForRemovalOnlyField;
        
        private bool wpucCriticalDatesLettingDateField;
        
        private ChangeRequestSearchOrder sortOrderField;
        
        private bool ascendingField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string District {
            get {
                return this.districtField;
            }
            set {
                this.districtField = value;
                this.RaisePropertyChanged("District");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
                this.RaisePropertyChanged("Status");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string Reason {
            get {
                return this.reasonField;
            }
            set {
                this.reasonField = value;
                this.RaisePropertyChanged("Reason");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string RequestType {
            get {
                return this.requestTypeField;
            }
            set {
                this.requestTypeField = value;
                this.RaisePropertyChanged("RequestType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
        public System.Nullable<int> RequestorId {
            get {
                return this.requestorIdField;
            }
            set {
                this.requestorIdField = value;
                this.RaisePropertyChanged("RequestorId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=5)]
        public System.Nullable<int> CompleterId {
            get {
                return this.completerIdField;
            }
            set {
                this.completerIdField = value;
                this.RaisePropertyChanged("CompleterId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=6)]
        public System.Nullable<System.DateTime> CreatedDateFrom {
            get {
                return this.createdDateFromField;
            }
            set {
                this.createdDateFromField = value;
                this.RaisePropertyChanged("CreatedDateFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=7)]
        public System.Nullable<System.DateTime> CreatedDateTo {
            get {
                return this.createdDateToField;
            }
            set {
                this.createdDateToField = value;
                this.RaisePropertyChanged("CreatedDateTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=8)]
        public System.Nullable<System.DateTime> SubmittedDateFrom {
            get {
                return this.submittedDateFromField;
            }
            set {
                this.submittedDateFromField = value;
                this.RaisePropertyChanged("SubmittedDateFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=9)]
        public System.Nullable<System.DateTime> SubmittedDateTo {
            get {
                return this.submittedDateToField;
            }
            set {
                this.submittedDateToField = value;
                this.RaisePropertyChanged("SubmittedDateTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=10)]
        public System.Nullable<System.DateTime> DueDateFrom {
            get {
                return this.dueDateFromField;
            }
            set {
                this.dueDateFromField = value;
                this.RaisePropertyChanged("DueDateFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=11)]
        public System.Nullable<System.DateTime> DueDateTo {
            get {
                return this.dueDateToField;
            }
            set {
                this.dueDateToField = value;
                this.RaisePropertyChanged("DueDateTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=12)]
        public System.Nullable<System.DateTime> CompletedDateFrom {
            get {
                return this.completedDateFromField;
            }
            set {
                this.completedDateFromField = value;
                this.RaisePropertyChanged("CompletedDateFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=13)]
        public System.Nullable<System.DateTime> CompletedDateTo {
            get {
                return this.completedDateToField;
            }
            set {
                this.completedDateToField = value;
                this.RaisePropertyChanged("CompletedDateTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=14)]
        public System.Nullable<int> FundingFiscalYearFrom {
            get {
                return this.fundingFiscalYearFromField;
            }
            set {
                this.fundingFiscalYearFromField = value;
                this.RaisePropertyChanged("FundingFiscalYearFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=15)]
        public System.Nullable<int> FundingFiscalYearTo {
            get {
                return this.fundingFiscalYearToField;
            }
            set {
                this.fundingFiscalYearToField = value;
                this.RaisePropertyChanged("FundingFiscalYearTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public bool ScheduleRequestsWithCommentsIncluded {
            get {
                return this.scheduleRequestsWithCommentsIncludedField;
            }
            set {
                this.scheduleRequestsWithCommentsIncludedField = value;
                this.RaisePropertyChanged("ScheduleRequestsWithCommentsIncluded");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public bool ScheduleRequestsForRemovalOnly {
            get {
                return this.scheduleRequestsForRemovalOnlyField;
            }
            set {
                this.scheduleRequestsForRemovalOnlyField = value;
                this.RaisePropertyChanged("ScheduleRequestsForRemovalOnly");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public bool WpucCriticalDatesLettingDate {
            get {
                return this.wpucCriticalDatesLettingDateField;
            }
            set {
                this.wpucCriticalDatesLettingDateField = value;
                this.RaisePropertyChanged("WpucCriticalDatesLettingDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public ChangeRequestSearchOrder SortOrder {
            get {
                return this.sortOrderField;
            }
            set {
                this.sortOrderField = value;
                this.RaisePropertyChanged("SortOrder");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public bool Ascending {
            get {
                return this.ascendingField;
            }
            set {
                this.ascendingField = value;
                this.RaisePropertyChanged("Ascending");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class DashboardProjectLinkId : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string itemField;
        
        private string itemSegmentField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
                this.RaisePropertyChanged("Item");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string ItemSegment {
            get {
                return this.itemSegmentField;
            }
            set {
                this.itemSegmentField = value;
                this.RaisePropertyChanged("ItemSegment");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class AdvanceSearchOptions : object, System.ComponentModel.INotifyPropertyChanged {
        
        private ProjectActiveStatus activeStatusField;
        
        private string segmentGroupField;
        
        private string transSystemField;
        
        private string localAgencyField;
        
        private string districtField;
        
        private string countyField;
        
        private string itemField;
        
        private string itemSegField;
        
        private System.Nullable<int> projectManagerIdField;
        
        private System.Nullable<int> backupProjectManagerIdField;
        
        private System.Nullable<int> projectManagerOrBackupManagerIdField;
        
        private string wpManagerField;
        
        private ProjectListSearchPattern wpManagerPatternField;
        
        private string descriptionField;
        
        private ProjectListSearchPattern descriptionPatternField;
        
        private string fundCodeField;
        
        private string phaseGroupField;
        
        private string contractNumberField;
        
        private ProjectListSearchPattern contractNumberPatternField;
        
        private string roadwayIdField;
        
        private ProjectListSearchPattern roadwayIdPatternField;
        
        private System.Nullable<decimal> milePostFromField;
        
        private System.Nullable<decimal> milePostToField;
        
        private string bridgeCountyField;
        
        private string bridgeSequenceField;
        
        private string statusField;
        
        private string contractClassField;
        
        private string programTypeField;
        
        private string workMixField;
        
        private ProjectListSortEnum sortOrderField;
        
        private bool ascendingField;
        
        private bool hasNoProjectManagerCheckField;
        
        private bool hasProjectManagerCheckField;
        
        private bool withoutPermitsCheckField;
        
        private bool onlySafteyProjectsField;
        
        private FiscalYearSearchPattern plansPatternField;
        
        private FiscalYearSearchPattern lettingPatternField;
        
        private FiscalYearSearchPattern productionPatternField;
        
        private FiscalYearSearchPattern constructionPatternField;
        
        private System.Nullable<int> fiscalYearFromField;
        
        private System.Nullable<int> fiscalYearToField;
        
        private System.Nullable<int> plansFromField;
        
        private System.Nullable<int> plansToField;
        
        private System.Nullable<int> lettingFromField;
        
        private System.Nullable<int> lettingToField;
        
        private System.Nullable<int> productionFromField;
        
        private System.Nullable<int> productionToField;
        
        private System.Nullable<int> constructionFromField;
        
        private System.Nullable<int> constructionToField;
        
        private System.Nullable<int> floatFromField;
        
        private System.Nullable<int> floatToField;
        
        private DashboardProjectLinkId[] projectLinkIdsField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public ProjectActiveStatus ActiveStatus {
            get {
                return this.activeStatusField;
            }
            set {
                this.activeStatusField = value;
                this.RaisePropertyChanged("ActiveStatus");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string SegmentGroup {
            get {
                return this.segmentGroupField;
            }
            set {
                this.segmentGroupField = value;
                this.RaisePropertyChanged("SegmentGroup");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string TransSystem {
            get {
                return this.transSystemField;
            }
            set {
                this.transSystemField = value;
                this.RaisePropertyChanged("TransSystem");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string LocalAgency {
            get {
                return this.localAgencyField;
            }
            set {
                this.localAgencyField = value;
                this.RaisePropertyChanged("LocalAgency");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string District {
            get {
                return this.districtField;
            }
            set {
                this.districtField = value;
                this.RaisePropertyChanged("District");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string County {
            get {
                return this.countyField;
            }
            set {
                this.countyField = value;
                this.RaisePropertyChanged("County");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
                this.RaisePropertyChanged("Item");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string ItemSeg {
            get {
                return this.itemSegField;
            }
            set {
                this.itemSegField = value;
                this.RaisePropertyChanged("ItemSeg");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=8)]
        public System.Nullable<int> ProjectManagerId {
            get {
                return this.projectManagerIdField;
            }
            set {
                this.projectManagerIdField = value;
                this.RaisePropertyChanged("ProjectManagerId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=9)]
        public System.Nullable<int> BackupProjectManagerId {
            get {
                return this.backupProjectManagerIdField;
            }
            set {
                this.backupProjectManagerIdField = value;
                this.RaisePropertyChanged("BackupProjectManagerId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=10)]
        public System.Nullable<int> ProjectManagerOrBackupManagerId {
            get {
                return this.projectManagerOrBackupManagerIdField;
            }
            set {
                this.projectManagerOrBackupManagerIdField = value;
                this.RaisePropertyChanged("ProjectManagerOrBackupManagerId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string WpManager {
            get {
                return this.wpManagerField;
            }
            set {
                this.wpManagerField = value;
                this.RaisePropertyChanged("WpManager");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public ProjectListSearchPattern WpManagerPattern {
            get {
                return this.wpManagerPatternField;
            }
            set {
                this.wpManagerPatternField = value;
                this.RaisePropertyChanged("WpManagerPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
                this.RaisePropertyChanged("Description");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public ProjectListSearchPattern DescriptionPattern {
            get {
                return this.descriptionPatternField;
            }
            set {
                this.descriptionPatternField = value;
                this.RaisePropertyChanged("DescriptionPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public string FundCode {
            get {
                return this.fundCodeField;
            }
            set {
                this.fundCodeField = value;
                this.RaisePropertyChanged("FundCode");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string PhaseGroup {
            get {
                return this.phaseGroupField;
            }
            set {
                this.phaseGroupField = value;
                this.RaisePropertyChanged("PhaseGroup");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string ContractNumber {
            get {
                return this.contractNumberField;
            }
            set {
                this.contractNumberField = value;
                this.RaisePropertyChanged("ContractNumber");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public ProjectListSearchPattern ContractNumberPattern {
            get {
                return this.contractNumberPatternField;
            }
            set {
                this.contractNumberPatternField = value;
                this.RaisePropertyChanged("ContractNumberPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public string RoadwayId {
            get {
                return this.roadwayIdField;
            }
            set {
                this.roadwayIdField = value;
                this.RaisePropertyChanged("RoadwayId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public ProjectListSearchPattern RoadwayIdPattern {
            get {
                return this.roadwayIdPatternField;
            }
            set {
                this.roadwayIdPatternField = value;
                this.RaisePropertyChanged("RoadwayIdPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=21)]
        public System.Nullable<decimal> MilePostFrom {
            get {
                return this.milePostFromField;
            }
            set {
                this.milePostFromField = value;
                this.RaisePropertyChanged("MilePostFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=22)]
        public System.Nullable<decimal> MilePostTo {
            get {
                return this.milePostToField;
            }
            set {
                this.milePostToField = value;
                this.RaisePropertyChanged("MilePostTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public string BridgeCounty {
            get {
                return this.bridgeCountyField;
            }
            set {
                this.bridgeCountyField = value;
                this.RaisePropertyChanged("BridgeCounty");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public string BridgeSequence {
            get {
                return this.bridgeSequenceField;
            }
            set {
                this.bridgeSequenceField = value;
                this.RaisePropertyChanged("BridgeSequence");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=25)]
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
                this.RaisePropertyChanged("Status");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=26)]
        public string ContractClass {
            get {
                return this.contractClassField;
            }
            set {
                this.contractClassField = value;
                this.RaisePropertyChanged("ContractClass");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=27)]
        public string ProgramType {
            get {
                return this.programTypeField;
            }
            set {
                this.programTypeField = value;
                this.RaisePropertyChanged("ProgramType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=28)]
        public string WorkMix {
            get {
                return this.workMixField;
            }
            set {
                this.workMixField = value;
                this.RaisePropertyChanged("WorkMix");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=29)]
        public ProjectListSortEnum SortOrder {
            get {
                return this.sortOrderField;
            }
            set {
                this.sortOrderField = value;
                this.RaisePropertyChanged("SortOrder");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=30)]
        public bool Ascending {
            get {
                return this.ascendingField;
            }
            set {
                this.ascendingField = value;
                this.RaisePropertyChanged("Ascending");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=31)]
        public bool HasNoProjectManagerCheck {
            get {
                return this.hasNoProjectManagerCheckField;
            }
            set {
                this.hasNoProjectManagerCheckField = value;
                this.RaisePropertyChanged("HasNoProjectManagerCheck");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=32)]
        public bool HasProjectManagerCheck {
            get {
                return this.hasProjectManagerCheckField;
            }
            set {
                this.hasProjectManagerCheckField = value;
                this.RaisePropertyChanged("HasProjectManagerCheck");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=33)]
        public bool WithoutPermitsCheck {
            get {
                return this.withoutPermitsCheckField;
            }
            set {
                this.withoutPermitsCheckField = value;
                this.RaisePropertyChanged("WithoutPermitsCheck");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=34)]
        public bool OnlySafteyProjects {
            get {
                return this.onlySafteyProjectsField;
            }
            set {
                this.onlySafteyProjectsField = value;
                this.RaisePropertyChanged("OnlySafteyProjects");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=35)]
        public FiscalYearSearchPattern PlansPattern {
            get {
                return this.plansPatternField;
            }
            set {
                this.plansPatternField = value;
                this.RaisePropertyChanged("PlansPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=36)]
        public FiscalYearSearchPattern LettingPattern {
            get {
                return this.lettingPatternField;
            }
            set {
                this.lettingPatternField = value;
                this.RaisePropertyChanged("LettingPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=37)]
        public FiscalYearSearchPattern ProductionPattern {
            get {
                return this.productionPatternField;
            }
            set {
                this.productionPatternField = value;
                this.RaisePropertyChanged("ProductionPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=38)]
        public FiscalYearSearchPattern ConstructionPattern {
            get {
                return this.constructionPatternField;
            }
            set {
                this.constructionPatternField = value;
                this.RaisePropertyChanged("ConstructionPattern");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=39)]
        public System.Nullable<int> FiscalYearFrom {
            get {
                return this.fiscalYearFromField;
            }
            set {
                this.fiscalYearFromField = value;
                this.RaisePropertyChanged("FiscalYearFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=40)]
        public System.Nullable<int> FiscalYearTo {
            get {
                return this.fiscalYearToField;
            }
            set {
                this.fiscalYearToField = value;
                this.RaisePropertyChanged("FiscalYearTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=41)]
        public System.Nullable<int> PlansFrom {
            get {
                return this.plansFromField;
            }
            set {
                this.plansFromField = value;
                this.RaisePropertyChanged("PlansFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=42)]
        public System.Nullable<int> PlansTo {
            get {
                return this.plansToField;
            }
            set {
                this.plansToField = value;
                this.RaisePropertyChanged("PlansTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=43)]
        public System.Nullable<int> LettingFrom {
            get {
                return this.lettingFromField;
            }
            set {
                this.lettingFromField = value;
                this.RaisePropertyChanged("LettingFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=44)]
        public System.Nullable<int> LettingTo {
            get {
                return this.lettingToField;
            }
            set {
                this.lettingToField = value;
                this.RaisePropertyChanged("LettingTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=45)]
        public System.Nullable<int> ProductionFrom {
            get {
                return this.productionFromField;
            }
            set {
                this.productionFromField = value;
                this.RaisePropertyChanged("ProductionFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=46)]
        public System.Nullable<int> ProductionTo {
            get {
                return this.productionToField;
            }
            set {
                this.productionToField = value;
                this.RaisePropertyChanged("ProductionTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=47)]
        public System.Nullable<int> ConstructionFrom {
            get {
                return this.constructionFromField;
            }
            set {
                this.constructionFromField = value;
                this.RaisePropertyChanged("ConstructionFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=48)]
        public System.Nullable<int> ConstructionTo {
            get {
                return this.constructionToField;
            }
            set {
                this.constructionToField = value;
                this.RaisePropertyChanged("ConstructionTo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=49)]
        public System.Nullable<int> FloatFrom {
            get {
                return this.floatFromField;
            }
            set {
                this.floatFromField = value;
                this.RaisePropertyChanged("FloatFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=50)]
        public System.Nullable<int> FloatTo {
            get {
                return this.floatToField;
            }
            set {
                this.floatToField = value;
                this.RaisePropertyChanged("FloatTo");
            }
        }
        
        [System.Xml.Serialization.XmlArrayAttribute(Order=51)]
        public DashboardProjectLinkId[] ProjectLinkIds {
            get {
                return this.projectLinkIdsField;
            }
            set {
                this.projectLinkIdsField = value;
                this.RaisePropertyChanged("ProjectLinkIds");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class FinalPlansItemResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string finalPlansItemTypeCodeField;
        
        private string finalPlansItemTypeDescriptionField;
        
        private bool activeField;
        
        private System.Nullable<System.DateTime> completedDateField;
        
        private PseeDocumentResult documentField;
        
        private string uniqueIdField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string FinalPlansItemTypeCode {
            get {
                return this.finalPlansItemTypeCodeField;
            }
            set {
                this.finalPlansItemTypeCodeField = value;
                this.RaisePropertyChanged("FinalPlansItemTypeCode");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string FinalPlansItemTypeDescription {
            get {
                return this.finalPlansItemTypeDescriptionField;
            }
            set {
                this.finalPlansItemTypeDescriptionField = value;
                this.RaisePropertyChanged("FinalPlansItemTypeDescription");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public bool Active {
            get {
                return this.activeField;
            }
            set {
                this.activeField = value;
                this.RaisePropertyChanged("Active");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
        public System.Nullable<System.DateTime> CompletedDate {
            get {
                return this.completedDateField;
            }
            set {
                this.completedDateField = value;
                this.RaisePropertyChanged("CompletedDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public PseeDocumentResult Document {
            get {
                return this.documentField;
            }
            set {
                this.documentField = value;
                this.RaisePropertyChanged("Document");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string UniqueId {
            get {
                return this.uniqueIdField;
            }
            set {
                this.uniqueIdField = value;
                this.RaisePropertyChanged("UniqueId");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class PseeDocumentResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int edmsIdField;
        
        private string nameField;
        
        private string documentTypeCodeField;
        
        private string documentTypeDescriptionField;
        
        private string descriptionField;
        
        private System.Nullable<System.DateTime> createdField;
        
        private string createdByField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int EdmsId {
            get {
                return this.edmsIdField;
            }
            set {
                this.edmsIdField = value;
                this.RaisePropertyChanged("EdmsId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
                this.RaisePropertyChanged("Name");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string DocumentTypeCode {
            get {
                return this.documentTypeCodeField;
            }
            set {
                this.documentTypeCodeField = value;
                this.RaisePropertyChanged("DocumentTypeCode");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string DocumentTypeDescription {
            get {
                return this.documentTypeDescriptionField;
            }
            set {
                this.documentTypeDescriptionField = value;
                this.RaisePropertyChanged("DocumentTypeDescription");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
                this.RaisePropertyChanged("Description");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=5)]
        public System.Nullable<System.DateTime> Created {
            get {
                return this.createdField;
            }
            set {
                this.createdField = value;
                this.RaisePropertyChanged("Created");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string CreatedBy {
            get {
                return this.createdByField;
            }
            set {
                this.createdByField = value;
                this.RaisePropertyChanged("CreatedBy");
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

#pragma warning restore 1591
