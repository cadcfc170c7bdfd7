namespace CreateProject.PSE_ExportDataService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class PermitMitigationCommentIdResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string itemField;
        
        private string itemSegmentField;
        
        private int permitSequenceField;
        
        private string mitigationTypeCodeField;
        
        private int mitigationCommentSequenceField;
        
        /// <remarks/>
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
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int PermitSequence {
            get {
                return this.permitSequenceField;
            }
            set {
                this.permitSequenceField = value;
                this.RaisePropertyChanged("PermitSequence");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string MitigationTypeCode {
            get {
                return this.mitigationTypeCodeField;
            }
            set {
                this.mitigationTypeCodeField = value;
                this.RaisePropertyChanged("MitigationTypeCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public int MitigationCommentSequence {
            get {
                return this.mitigationCommentSequenceField;
            }
            set {
                this.mitigationCommentSequenceField = value;
                this.RaisePropertyChanged("MitigationCommentSequence");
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
    public partial class ProjectLinkResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string itemField;
        
        private string itemSegmentField;
        
        private string projectManagerField;
        
        private System.Nullable<int> primaryProjectManagerIdField;
        
        private StaffMemberResult primaryProjectManagerInfoField;
        
        private string countyField;
        
        private string countyCodeField;
        
        private string localNameField;
        
        private string contractClassField;
        
        private string contractClassCodeField;
        
        private string federalOversightField;
        
        private string managingDistrictField;
        
        private string wpManagerField;
        
        private string projectDescriptionField;
        
        private string statusField;
        
        private string statusCodeField;
        
        private string limitsField;
        
        private string limitsFromField;
        
        private string limitsToField;
        
        private string itemSegmentDescriptionField;

        private string workMixField;

        private string workMixCodeField;

        private string districtCodeField;

        private string projectHistoryTextField;

        private string projectLocationTextField;

        private string projectSummaryTextField;

        private string projectUriField;

        private string wpManagerNameField;

        private string permitRequiredCodeField;

        private string wpVersionField;

        private string geoDistrictField;

        private string boxCodeField;

        private string transportSystemField;

        private string transportSystemCodeField;

        private string wpUnitOfMeasureField;

        private string itemAndSegmentField;

        private bool isAdoptedField;

        private System.Nullable<System.DateTime> scheduleLockedThroughDateField;

        private System.Nullable<System.DateTime> scopeLockedThroughDateField;

        private System.Nullable<System.DateTime> estimateLockedThroughDateField;

        private string permitModuleCommentTextField;

        private string finalPlansProcessingCommentTextField;

        private System.Nullable<decimal> projectLengthField;

        private System.Nullable<decimal> workLengthField;

        private string productionDateField;

        private string lettingDateField;

        private string plansToTallahasseeDateField;

        private string plansToDistrictDateField;

        private System.Nullable<int> passScoreField;

        private int[] backupProjectManagerIdsField;

        /// <remarks/>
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
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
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
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
        public System.Nullable<int> PrimaryProjectManagerId {
            get {
                return this.primaryProjectManagerIdField;
            }
            set {
                this.primaryProjectManagerIdField = value;
                this.RaisePropertyChanged("PrimaryProjectManagerId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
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
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string CountyCode {
            get {
                return this.countyCodeField;
            }
            set {
                this.countyCodeField = value;
                this.RaisePropertyChanged("CountyCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string LocalName {
            get {
                return this.localNameField;
            }
            set {
                this.localNameField = value;
                this.RaisePropertyChanged("LocalName");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string ContractClassCode {
            get {
                return this.contractClassCodeField;
            }
            set {
                this.contractClassCodeField = value;
                this.RaisePropertyChanged("ContractClassCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public string FederalOversight {
            get {
                return this.federalOversightField;
            }
            set {
                this.federalOversightField = value;
                this.RaisePropertyChanged("FederalOversight");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public string StatusCode {
            get {
                return this.statusCodeField;
            }
            set {
                this.statusCodeField = value;
                this.RaisePropertyChanged("StatusCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string Limits {
            get {
                return this.limitsField;
            }
            set {
                this.limitsField = value;
                this.RaisePropertyChanged("Limits");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string LimitsFrom {
            get {
                return this.limitsFromField;
            }
            set {
                this.limitsFromField = value;
                this.RaisePropertyChanged("LimitsFrom");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public string LimitsTo {
            get {
                return this.limitsToField;
            }
            set {
                this.limitsToField = value;
                this.RaisePropertyChanged("LimitsTo");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public string ItemSegmentDescription {
            get {
                return this.itemSegmentDescriptionField;
            }
            set {
                this.itemSegmentDescriptionField = value;
                this.RaisePropertyChanged("ItemSegmentDescription");
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public string WorkMix {
            get {
                return this.workMixField;
            }
            set {
                this.workMixField = value;
                this.RaisePropertyChanged("WorkMix");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=21)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=22)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public string ProjectHistoryText {
            get {
                return this.projectHistoryTextField;
            }
            set {
                this.projectHistoryTextField = value;
                this.RaisePropertyChanged("ProjectHistoryText");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public string ProjectLocationText {
            get {
                return this.projectLocationTextField;
            }
            set {
                this.projectLocationTextField = value;
                this.RaisePropertyChanged("ProjectLocationText");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=25)]
        public string ProjectSummaryText {
            get {
                return this.projectSummaryTextField;
            }
            set {
                this.projectSummaryTextField = value;
                this.RaisePropertyChanged("ProjectSummaryText");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=26)]
        public string ProjectUri {
            get {
                return this.projectUriField;
            }
            set {
                this.projectUriField = value;
                this.RaisePropertyChanged("ProjectUri");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=27)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=28)]
        public string PermitRequiredCode {
            get {
                return this.permitRequiredCodeField;
            }
            set {
                this.permitRequiredCodeField = value;
                this.RaisePropertyChanged("PermitRequiredCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=29)]
        public string WpVersion {
            get {
                return this.wpVersionField;
            }
            set {
                this.wpVersionField = value;
                this.RaisePropertyChanged("WpVersion");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=30)]
        public string GeoDistrict {
            get {
                return this.geoDistrictField;
            }
            set {
                this.geoDistrictField = value;
                this.RaisePropertyChanged("GeoDistrict");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=31)]
        public string BoxCode {
            get {
                return this.boxCodeField;
            }
            set {
                this.boxCodeField = value;
                this.RaisePropertyChanged("BoxCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=32)]
        public string TransportSystem {
            get {
                return this.transportSystemField;
            }
            set {
                this.transportSystemField = value;
                this.RaisePropertyChanged("TransportSystem");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=33)]
        public string TransportSystemCode {
            get {
                return this.transportSystemCodeField;
            }
            set {
                this.transportSystemCodeField = value;
                this.RaisePropertyChanged("TransportSystemCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=34)]
        public string WpUnitOfMeasure {
            get {
                return this.wpUnitOfMeasureField;
            }
            set {
                this.wpUnitOfMeasureField = value;
                this.RaisePropertyChanged("WpUnitOfMeasure");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=35)]
        public string ItemAndSegment {
            get {
                return this.itemAndSegmentField;
            }
            set {
                this.itemAndSegmentField = value;
                this.RaisePropertyChanged("ItemAndSegment");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=36)]
        public bool IsAdopted {
            get {
                return this.isAdoptedField;
            }
            set {
                this.isAdoptedField = value;
                this.RaisePropertyChanged("IsAdopted");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=37)]
        public System.Nullable<System.DateTime> ScheduleLockedThroughDate {
            get {
                return this.scheduleLockedThroughDateField;
            }
            set {
                this.scheduleLockedThroughDateField = value;
                this.RaisePropertyChanged("ScheduleLockedThroughDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=38)]
        public System.Nullable<System.DateTime> ScopeLockedThroughDate {
            get {
                return this.scopeLockedThroughDateField;
            }
            set {
                this.scopeLockedThroughDateField = value;
                this.RaisePropertyChanged("ScopeLockedThroughDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=39)]
        public System.Nullable<System.DateTime> EstimateLockedThroughDate {
            get {
                return this.estimateLockedThroughDateField;
            }
            set {
                this.estimateLockedThroughDateField = value;
                this.RaisePropertyChanged("EstimateLockedThroughDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=40)]
        public string PermitModuleCommentText {
            get {
                return this.permitModuleCommentTextField;
            }
            set {
                this.permitModuleCommentTextField = value;
                this.RaisePropertyChanged("PermitModuleCommentText");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=41)]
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
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=42)]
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
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=43)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=44)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=45)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=46)]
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
        [System.Xml.Serialization.XmlElementAttribute(Order=47)]
        public string PlansToDistrictDate {
            get {
                return this.plansToDistrictDateField;
            }
            set {
                this.plansToDistrictDateField = value;
                this.RaisePropertyChanged("PlansToDistrictDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=48)]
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
        [System.Xml.Serialization.XmlArrayAttribute(Order=49)]
        public int[] BackupProjectManagerIds {
            get {
                return this.backupProjectManagerIdsField;
            }
            set {
                this.backupProjectManagerIdsField = value;
                this.RaisePropertyChanged("BackupProjectManagerIds");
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
    public partial class PermitFeeResult : object, System.ComponentModel.INotifyPropertyChanged {
        
        private PermitFeeId idField;
        
        private string feeLPOIdField;
        
        private System.Nullable<decimal> feeAmountField;
        
        private string feeAmountAsStringField;
        
        private System.Nullable<System.DateTime> feePaymentDateField;
        
        private string feeStatusCodeField;
        
        private string feeStatusDescriptionField;
        
        private string feeDescriptionField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public PermitFeeId Id {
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
        public string FeeLPOId {
            get {
                return this.feeLPOIdField;
            }
            set {
                this.feeLPOIdField = value;
                this.RaisePropertyChanged("FeeLPOId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
        public System.Nullable<decimal> FeeAmount {
            get {
                return this.feeAmountField;
            }
            set {
                this.feeAmountField = value;
                this.RaisePropertyChanged("FeeAmount");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string FeeAmountAsString {
            get {
                return this.feeAmountAsStringField;
            }
            set {
                this.feeAmountAsStringField = value;
                this.RaisePropertyChanged("FeeAmountAsString");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
        public System.Nullable<System.DateTime> FeePaymentDate {
            get {
                return this.feePaymentDateField;
            }
            set {
                this.feePaymentDateField = value;
                this.RaisePropertyChanged("FeePaymentDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string FeeStatusCode {
            get {
                return this.feeStatusCodeField;
            }
            set {
                this.feeStatusCodeField = value;
                this.RaisePropertyChanged("FeeStatusCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string FeeStatusDescription {
            get {
                return this.feeStatusDescriptionField;
            }
            set {
                this.feeStatusDescriptionField = value;
                this.RaisePropertyChanged("FeeStatusDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string FeeDescription {
            get {
                return this.feeDescriptionField;
            }
            set {
                this.feeDescriptionField = value;
                this.RaisePropertyChanged("FeeDescription");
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
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EdmsDocumentSearch))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Poco))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EdmsDocumentId))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EdmsDocument))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PermitFeeId))]
    public abstract partial class ObjectProfile : object, System.ComponentModel.INotifyPropertyChanged {
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
