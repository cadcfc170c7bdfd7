namespace CreateProject.PSE_ExportDataService {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="PSE_ExportDataService.ExportDataServiceSoap")]
    public interface ExportDataServiceSoap {
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetMachineName", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string GetMachineName();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetMachineName", ReplyAction="*")]
        System.Threading.Tasks.Task<string> GetMachineNameAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictPrimaveraProjectsTotalCount", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int GetAllDistrictPrimaveraProjectsTotalCount(string districtCode);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictPrimaveraProjectsTotalCount", ReplyAction="*")]
        System.Threading.Tasks.Task<int> GetAllDistrictPrimaveraProjectsTotalCountAsync(string districtCode);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDistrictPrimaveraProjects", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PrimaveraProjectResult[] GetDistrictPrimaveraProjects(string districtCode, int startingPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDistrictPrimaveraProjects", ReplyAction="*")]
        System.Threading.Tasks.Task<PrimaveraProjectResult[]> GetDistrictPrimaveraProjectsAsync(string districtCode, int startingPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictPrimaveraActivitiesTotalCount", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        int GetAllDistrictPrimaveraActivitiesTotalCount(string districtCode);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictPrimaveraActivitiesTotalCount", ReplyAction="*")]
        System.Threading.Tasks.Task<int> GetAllDistrictPrimaveraActivitiesTotalCountAsync(string districtCode);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictPrimaveraActivities", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PrimaveraActivityResult[] GetAllDistrictPrimaveraActivities(string districtCode, int startingPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictPrimaveraActivities", ReplyAction="*")]
        System.Threading.Tasks.Task<PrimaveraActivityResult[]> GetAllDistrictPrimaveraActivitiesAsync(string districtCode, int startingPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPrimaveraActivities", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PrimaveraActivityResult[] GetPrimaveraActivities(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPrimaveraActivities", ReplyAction="*")]
        System.Threading.Tasks.Task<PrimaveraActivityResult[]> GetPrimaveraActivitiesAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPrimaveraActivityTypeId", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        int GetPrimaveraActivityTypeId(string district, string code);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPrimaveraActivityTypeId", ReplyAction="*")]
        System.Threading.Tasks.Task<int> GetPrimaveraActivityTypeIdAsync(string district, string code);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPrimaveraProjectCodeTypeId", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        int GetPrimaveraProjectCodeTypeId(string district, string code);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPrimaveraProjectCodeTypeId", ReplyAction="*")]
        System.Threading.Tasks.Task<int> GetPrimaveraProjectCodeTypeIdAsync(string district, string code);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPsmActivities", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PsmActivityDateResult[] GetPsmActivities(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPsmActivities", ReplyAction="*")]
        System.Threading.Tasks.Task<PsmActivityDateResult[]> GetPsmActivitiesAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetValidDistrictCodes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetValidDistrictCodes();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetValidDistrictCodes", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetValidDistrictCodesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictProjectStatuses", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectStatusListResult GetAllDistrictProjectStatuses(string districtCode, int startingPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllDistrictProjectStatuses", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectStatusListResult> GetAllDistrictProjectStatusesAsync(string districtCode, int startingPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetExternalContact", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ExternalContactResult GetExternalContact(int id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetExternalContact", ReplyAction="*")]
        System.Threading.Tasks.Task<ExternalContactResult> GetExternalContactAsync(int id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetExternalContacts", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ExternalContactResult[] GetExternalContacts(int startPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetExternalContacts", ReplyAction="*")]
        System.Threading.Tasks.Task<ExternalContactResult[]> GetExternalContactsAsync(int startPosition, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetExternalContactCount", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        int GetExternalContactCount();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetExternalContactCount", ReplyAction="*")]
        System.Threading.Tasks.Task<int> GetExternalContactCountAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectExternalContacts", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectExternalContactResult[] GetProjectExternalContacts(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectExternalContacts", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectExternalContactResult[]> GetProjectExternalContactsAsync(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentExternalContacts", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectExternalContactResult[] GetEnvironmentExternalContacts(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentExternalContacts", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectExternalContactResult[]> GetEnvironmentExternalContactsAsync(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetFinalPlansProcessingItems", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        FinalPlansItemResult[] GetFinalPlansProcessingItems(string item, string itemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetFinalPlansProcessingItems", ReplyAction="*")]
        System.Threading.Tasks.Task<FinalPlansItemResult[]> GetFinalPlansProcessingItemsAsync(string item, string itemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetStaffReferencedInPSEETotalCount", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        int GetStaffReferencedInPSEETotalCount();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetStaffReferencedInPSEETotalCount", ReplyAction="*")]
        System.Threading.Tasks.Task<int> GetStaffReferencedInPSEETotalCountAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetStaffReferencedInPSEE", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        StaffMemberResult[] GetStaffReferencedInPSEE(int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetStaffReferencedInPSEE", ReplyAction="*")]
        System.Threading.Tasks.Task<StaffMemberResult[]> GetStaffReferencedInPSEEAsync(int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectInternalContacts", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        InternalContactResult[] GetProjectInternalContacts(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectInternalContacts", ReplyAction="*")]
        System.Threading.Tasks.Task<InternalContactResult[]> GetProjectInternalContactsAsync(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProject", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectLinkResult GetProject(string item, string itemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProject", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectLinkResult> GetProjectAsync(string item, string itemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermit", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PermitResult GetPermit(string item, string itemSeg, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermit", ReplyAction="*")]
        System.Threading.Tasks.Task<PermitResult> GetPermitAsync(string item, string itemSeg, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermitFees", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PermitFeeResult[] GetPermitFees(string item, string itemSeg, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermitFees", ReplyAction="*")]
        System.Threading.Tasks.Task<PermitFeeResult[]> GetPermitFeesAsync(string item, string itemSeg, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermitMitigations", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PermitMitigationResult[] GetPermitMitigations(string item, string itemSeg, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermitMitigations", ReplyAction="*")]
        System.Threading.Tasks.Task<PermitMitigationResult[]> GetPermitMitigationsAsync(string item, string itemSeg, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectPermits", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PermitResult[] GetProjectPermits(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectPermits", ReplyAction="*")]
        System.Threading.Tasks.Task<PermitResult[]> GetProjectPermitsAsync(string wpItem, string wpItemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermitProjects", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectLinkResult[] GetPermitProjects(string wpItem, string wpItemSeg, int permitSequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermitProjects", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectLinkResult[]> GetPermitProjectsAsync(string wpItem, string wpItemSeg, int permitSequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjects", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectSearchListResult GetProjects(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjects", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectSearchListResult> GetProjectsAsync(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectLevelDocuments", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PseeDocumentListResult GetProjectLevelDocuments(string item, string itemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectLevelDocuments", ReplyAction="*")]
        System.Threading.Tasks.Task<PseeDocumentListResult> GetProjectLevelDocumentsAsync(string item, string itemSeg);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllEDMSDocumentsForProject", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        EdmsDocumentListResult GetAllEDMSDocumentsForProject(EdmsDocumentSearch searchParam, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllEDMSDocumentsForProject", ReplyAction="*")]
        System.Threading.Tasks.Task<EdmsDocumentListResult> GetAllEDMSDocumentsForProjectAsync(EdmsDocumentSearch searchParam, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetValidProjectDocumentTypeCodes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetValidProjectDocumentTypeCodes();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetValidProjectDocumentTypeCodes", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetValidProjectDocumentTypeCodesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithContracts", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectSearchListResult GetProjectsWithContracts(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve, bool excludeUmbrella);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithContracts", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectSearchListResult> GetProjectsWithContractsAsync(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve, bool excludeUmbrella);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithProductionReportFields", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectSearchListResult GetProjectsWithProductionReportFields(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithProductionReportFields", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectSearchListResult> GetProjectsWithProductionReportFieldsAsync(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithContractsAndFinancial", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectSearchListResult GetProjectsWithContractsAndFinancial(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve, bool excludeUmbrella);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithContractsAndFinancial", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectSearchListResult> GetProjectsWithContractsAndFinancialAsync(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve, bool excludeUmbrella);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithAgencyNames", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectSearchListResult GetProjectsWithAgencyNames(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve, bool loadAgencyName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithAgencyNames", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectSearchListResult> GetProjectsWithAgencyNamesAsync(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve, bool loadAgencyName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithOnlyAgencyNames", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectSearchLimitedListResult GetProjectsWithOnlyAgencyNames(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectsWithOnlyAgencyNames", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectSearchLimitedListResult> GetProjectsWithOnlyAgencyNamesAsync(AdvanceSearchOptions aso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SearchVendors", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        TviVendorListResult SearchVendors(string partialName, bool includeInactive);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SearchVendors", ReplyAction="*")]
        System.Threading.Tasks.Task<TviVendorListResult> SearchVendorsAsync(string partialName, bool includeInactive);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SearchContracts", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ContractListResult SearchContracts(string partialId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SearchContracts", ReplyAction="*")]
        System.Threading.Tasks.Task<ContractListResult> SearchContractsAsync(string partialId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectFactSheets", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectFactSheetListResult GetProjectFactSheets(string districtCode, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectFactSheets", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectFactSheetListResult> GetProjectFactSheetsAsync(string districtCode, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetChangeRequests", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ChangeRequestSearchListResult GetChangeRequests(AdvanceSearchOptions aso, ChangeRequestSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetChangeRequests", ReplyAction="*")]
        System.Threading.Tasks.Task<ChangeRequestSearchListResult> GetChangeRequestsAsync(AdvanceSearchOptions aso, ChangeRequestSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEstimateChangeRequests", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        EstimateChangeRequestSearchListResult GetEstimateChangeRequests(AdvanceSearchOptions aso, ChangeRequestSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEstimateChangeRequests", ReplyAction="*")]
        System.Threading.Tasks.Task<EstimateChangeRequestSearchListResult> GetEstimateChangeRequestsAsync(AdvanceSearchOptions aso, ChangeRequestSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetScopeChangeRequests", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ScopeChangeRequestSearchListResult GetScopeChangeRequests(AdvanceSearchOptions aso, ChangeRequestSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetScopeChangeRequests", ReplyAction="*")]
        System.Threading.Tasks.Task<ScopeChangeRequestSearchListResult> GetScopeChangeRequestsAsync(AdvanceSearchOptions aso, ChangeRequestSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEstimateChangeRequestById", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        EstimateChangeRequestResult GetEstimateChangeRequestById(int changeRequestId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEstimateChangeRequestById", ReplyAction="*")]
        System.Threading.Tasks.Task<EstimateChangeRequestResult> GetEstimateChangeRequestByIdAsync(int changeRequestId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitments", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PseeCommitmentSearchListResult GetPseeCommitments(AdvanceSearchOptions aso, CommitmentSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitments", ReplyAction="*")]
        System.Threading.Tasks.Task<PseeCommitmentSearchListResult> GetPseeCommitmentsAsync(AdvanceSearchOptions aso, CommitmentSearchOptions cso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermits", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PermitSearchListResult GetPermits(AdvanceSearchOptions aso, PermitSearchOptions pso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPermits", ReplyAction="*")]
        System.Threading.Tasks.Task<PermitSearchListResult> GetPermitsAsync(AdvanceSearchOptions aso, PermitSearchOptions pso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironment", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        EnvironmentalComplianceSearchListResult GetEnvironment(AdvanceSearchOptions aso, EnvironmentSearchOptions eso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironment", ReplyAction="*")]
        System.Threading.Tasks.Task<EnvironmentalComplianceSearchListResult> GetEnvironmentAsync(AdvanceSearchOptions aso, EnvironmentSearchOptions eso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDesignApprovalRequests", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        DesignApprovalRequestSearchListResult GetDesignApprovalRequests(AdvanceSearchOptions aso, DesignRequestSearchOptions dso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDesignApprovalRequests", ReplyAction="*")]
        System.Threading.Tasks.Task<DesignApprovalRequestSearchListResult> GetDesignApprovalRequestsAsync(AdvanceSearchOptions aso, DesignRequestSearchOptions dso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrders", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        SurveyWorkOrderSearchListResult GetSurveyWorkOrders(AdvanceSearchOptions aso, SurveyWorkOrderSearchOptions sso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrders", ReplyAction="*")]
        System.Threading.Tasks.Task<SurveyWorkOrderSearchListResult> GetSurveyWorkOrdersAsync(AdvanceSearchOptions aso, SurveyWorkOrderSearchOptions sso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetJournals", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ProjectThreadSearchListResult GetJournals(AdvanceSearchOptions aso, JournalSearchOptions jso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetJournals", ReplyAction="*")]
        System.Threading.Tasks.Task<ProjectThreadSearchListResult> GetJournalsAsync(AdvanceSearchOptions aso, JournalSearchOptions jso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetResolutionTrackingIssues", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        RtmSearchListResult GetResolutionTrackingIssues(AdvanceSearchOptions aso, RtmSearchOptions rso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetResolutionTrackingIssues", ReplyAction="*")]
        System.Threading.Tasks.Task<RtmSearchListResult> GetResolutionTrackingIssuesAsync(AdvanceSearchOptions aso, RtmSearchOptions rso, int startingRecord, int maxNumberToRetrieve);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectPseeCommitments", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        PseeCommitmentResult[] GetProjectPseeCommitments(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectPseeCommitments", ReplyAction="*")]
        System.Threading.Tasks.Task<PseeCommitmentResult[]> GetProjectPseeCommitmentsAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentTypes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetPseeCommitmentTypes();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentTypes", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetPseeCommitmentTypesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentProjectTypeCode", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        string GetPseeCommitmentProjectTypeCode();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentProjectTypeCode", ReplyAction="*")]
        System.Threading.Tasks.Task<string> GetPseeCommitmentProjectTypeCodeAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentEnvironmentalTypeCode", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        string GetPseeCommitmentEnvironmentalTypeCode();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentEnvironmentalTypeCode", ReplyAction="*")]
        System.Threading.Tasks.Task<string> GetPseeCommitmentEnvironmentalTypeCodeAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentStatuses", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetPseeCommitmentStatuses();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentStatuses", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetPseeCommitmentStatusesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentDefaultStatusCode", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        string GetPseeCommitmentDefaultStatusCode();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPseeCommitmentDefaultStatusCode", ReplyAction="*")]
        System.Threading.Tasks.Task<string> GetPseeCommitmentDefaultStatusCodeAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentalDetermination", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        EnvironmentalComplianceResult GetEnvironmentalDetermination(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentalDetermination", ReplyAction="*")]
        System.Threading.Tasks.Task<EnvironmentalComplianceResult> GetEnvironmentalDeterminationAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentalClassOfActionCodes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        string[] GetEnvironmentalClassOfActionCodes(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentalClassOfActionCodes", ReplyAction="*")]
        System.Threading.Tasks.Task<string[]> GetEnvironmentalClassOfActionCodesAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentalStatusCodes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetEnvironmentalStatusCodes();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEnvironmentalStatusCodes", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetEnvironmentalStatusCodesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetCriticalScheduleChangeRequest", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CriticalScheduleChangeRequestResult GetCriticalScheduleChangeRequest(int id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetCriticalScheduleChangeRequest", ReplyAction="*")]
        System.Threading.Tasks.Task<CriticalScheduleChangeRequestResult> GetCriticalScheduleChangeRequestAsync(int id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectCriticalScheduleChangeRequests", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CriticalScheduleChangeRequestResult[] GetProjectCriticalScheduleChangeRequests(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectCriticalScheduleChangeRequests", ReplyAction="*")]
        System.Threading.Tasks.Task<CriticalScheduleChangeRequestResult[]> GetProjectCriticalScheduleChangeRequestsAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectChangeRequestReasonCodes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetProjectChangeRequestReasonCodes();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectChangeRequestReasonCodes", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetProjectChangeRequestReasonCodesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetScheduleChangeRequest", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ScheduleChangeRequestResult GetScheduleChangeRequest(int id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetScheduleChangeRequest", ReplyAction="*")]
        System.Threading.Tasks.Task<ScheduleChangeRequestResult> GetScheduleChangeRequestAsync(int id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectScheduleChangeRequests", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        ScheduleChangeRequestResult[] GetProjectScheduleChangeRequests(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectScheduleChangeRequests", ReplyAction="*")]
        System.Threading.Tasks.Task<ScheduleChangeRequestResult[]> GetProjectScheduleChangeRequestsAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectSurveyWorkOrders", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        SurveyWorkOrderResult[] GetProjectSurveyWorkOrders(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProjectSurveyWorkOrders", ReplyAction="*")]
        System.Threading.Tasks.Task<SurveyWorkOrderResult[]> GetProjectSurveyWorkOrdersAsync(string item, string itemSegment);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrderById", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        SurveyWorkOrderResult GetSurveyWorkOrderById(string id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrderById", ReplyAction="*")]
        System.Threading.Tasks.Task<SurveyWorkOrderResult> GetSurveyWorkOrderByIdAsync(string id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrder", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        SurveyWorkOrderResult GetSurveyWorkOrder(string item, string itemSegment, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrder", ReplyAction="*")]
        System.Threading.Tasks.Task<SurveyWorkOrderResult> GetSurveyWorkOrderAsync(string item, string itemSegment, int sequence);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrderRequestLevelCodes", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(SwoSurveyResult))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ObjectProfile))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(ListResult))]
        CodeValue[] GetSurveyWorkOrderRequestLevelCodes();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSurveyWorkOrderRequestLevelCodes", ReplyAction="*")]
        System.Threading.Tasks.Task<CodeValue[]> GetSurveyWorkOrderRequestLevelCodesAsync();
    }
}
