namespace CreateProject
{
    namespace PSE_ExportDataService
    {
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.ComponentModel.DesignerCategoryAttribute("code")]
        [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://tempuri.org/")]
        public class SwoDesignSurveyResult : SwoSurveyResult
        {

            private bool isTopographyRequiredField;

            private string topographyFromToField;

            private string topographyRightLeftField;

            private bool isDigitalTerrainRequiredField;

            private string digitalTerrainFromToField;

            private string digitalTerrainRightLeftField;

            private bool isRoadwayCrossSectionRequiredField;

            private string roadwayCrossSectionIntervalField;

            private string roadwayCrossSectionRightLeftField;

            private bool isProfileRequiredField;

            private string profileDistanceField;

            private bool isSideStreetRequiredField;

            private string sideStreetWhichField;

            private string sideStreetBaselineField;

            private string sideStreetAngleField;

            private string sideStreetStationField;

            private bool isOutfallSurveyRequiredField;

            private string outfallSurveyTextField;

            private bool isDrainageSurveyRequiredField;

            private bool isBridgeSurveyRequiredField;

            private string bridgeSurveyDetailField;

            private bool isChannelSurveyRequiredField;

            private string channelSurveyLimitsField;

            private bool isPondSiteSurveyRequiredField;

            private string pondSiteSurveyLimitsField;

            private bool isGeotechSurveyRequiredField;

            private string geotechBoringsField;

            private bool isMiscSurveyRequiredField;

            private string miscSurveyDetailField;

            [System.Xml.Serialization.XmlElementAttribute(Order = 0)]
            public bool IsTopographyRequired
            {
                get
                {
                    return this.isTopographyRequiredField;
                }
                set
                {
                    this.isTopographyRequiredField = value;
                    this.RaisePropertyChanged("IsTopographyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 1)]
            public string TopographyFromTo
            {
                get
                {
                    return this.topographyFromToField;
                }
                set
                {
                    this.topographyFromToField = value;
                    this.RaisePropertyChanged("TopographyFromTo");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 2)]
            public string TopographyRightLeft
            {
                get
                {
                    return this.topographyRightLeftField;
                }
                set
                {
                    this.topographyRightLeftField = value;
                    this.RaisePropertyChanged("TopographyRightLeft");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 3)]
            public bool IsDigitalTerrainRequired
            {
                get
                {
                    return this.isDigitalTerrainRequiredField;
                }
                set
                {
                    this.isDigitalTerrainRequiredField = value;
                    this.RaisePropertyChanged("IsDigitalTerrainRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 4)]
            public string DigitalTerrainFromTo
            {
                get
                {
                    return this.digitalTerrainFromToField;
                }
                set
                {
                    this.digitalTerrainFromToField = value;
                    this.RaisePropertyChanged("DigitalTerrainFromTo");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 5)]
            public string DigitalTerrainRightLeft
            {
                get
                {
                    return this.digitalTerrainRightLeftField;
                }
                set
                {
                    this.digitalTerrainRightLeftField = value;
                    this.RaisePropertyChanged("DigitalTerrainRightLeft");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 6)]
            public bool IsRoadwayCrossSectionRequired
            {
                get
                {
                    return this.isRoadwayCrossSectionRequiredField;
                }
                set
                {
                    this.isRoadwayCrossSectionRequiredField = value;
                    this.RaisePropertyChanged("IsRoadwayCrossSectionRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 7)]
            public string RoadwayCrossSectionInterval
            {
                get
                {
                    return this.roadwayCrossSectionIntervalField;
                }
                set
                {
                    this.roadwayCrossSectionIntervalField = value;
                    this.RaisePropertyChanged("RoadwayCrossSectionInterval");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 8)]
            public string RoadwayCrossSectionRightLeft
            {
                get
                {
                    return this.roadwayCrossSectionRightLeftField;
                }
                set
                {
                    this.roadwayCrossSectionRightLeftField = value;
                    this.RaisePropertyChanged("RoadwayCrossSectionRightLeft");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 9)]
            public bool IsProfileRequired
            {
                get
                {
                    return this.isProfileRequiredField;
                }
                set
                {
                    this.isProfileRequiredField = value;
                    this.RaisePropertyChanged("IsProfileRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 10)]
            public string ProfileDistance
            {
                get
                {
                    return this.profileDistanceField;
                }
                set
                {
                    this.profileDistanceField = value;
                    this.RaisePropertyChanged("ProfileDistance");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 11)]
            public bool IsSideStreetRequired
            {
                get
                {
                    return this.isSideStreetRequiredField;
                }
                set
                {
                    this.isSideStreetRequiredField = value;
                    this.RaisePropertyChanged("IsSideStreetRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 12)]
            public string SideStreetWhich
            {
                get
                {
                    return this.sideStreetWhichField;
                }
                set
                {
                    this.sideStreetWhichField = value;
                    this.RaisePropertyChanged("SideStreetWhich");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 13)]
            public string SideStreetBaseline
            {
                get
                {
                    return this.sideStreetBaselineField;
                }
                set
                {
                    this.sideStreetBaselineField = value;
                    this.RaisePropertyChanged("SideStreetBaseline");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 14)]
            public string SideStreetAngle
            {
                get
                {
                    return this.sideStreetAngleField;
                }
                set
                {
                    this.sideStreetAngleField = value;
                    this.RaisePropertyChanged("SideStreetAngle");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 15)]
            public string SideStreetStation
            {
                get
                {
                    return this.sideStreetStationField;
                }
                set
                {
                    this.sideStreetStationField = value;
                    this.RaisePropertyChanged("SideStreetStation");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 16)]
            public bool IsOutfallSurveyRequired
            {
                get
                {
                    return this.isOutfallSurveyRequiredField;
                }
                set
                {
                    this.isOutfallSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsOutfallSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 17)]
            public string OutfallSurveyText
            {
                get
                {
                    return this.outfallSurveyTextField;
                }
                set
                {
                    this.outfallSurveyTextField = value;
                    this.RaisePropertyChanged("OutfallSurveyText");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 18)]
            public bool IsDrainageSurveyRequired
            {
                get
                {
                    return this.isDrainageSurveyRequiredField;
                }
                set
                {
                    this.isDrainageSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsDrainageSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 19)]
            public bool IsBridgeSurveyRequired
            {
                get
                {
                    return this.isBridgeSurveyRequiredField;
                }
                set
                {
                    this.isBridgeSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsBridgeSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 20)]
            public string BridgeSurveyDetail
            {
                get
                {
                    return this.bridgeSurveyDetailField;
                }
                set
                {
                    this.bridgeSurveyDetailField = value;
                    this.RaisePropertyChanged("BridgeSurveyDetail");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 21)]
            public bool IsChannelSurveyRequired
            {
                get
                {
                    return this.isChannelSurveyRequiredField;
                }
                set
                {
                    this.isChannelSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsChannelSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 22)]
            public string ChannelSurveyLimits
            {
                get
                {
                    return this.channelSurveyLimitsField;
                }
                set
                {
                    this.channelSurveyLimitsField = value;
                    this.RaisePropertyChanged("ChannelSurveyLimits");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 23)]
            public bool IsPondSiteSurveyRequired
            {
                get
                {
                    return this.isPondSiteSurveyRequiredField;
                }
                set
                {
                    this.isPondSiteSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsPondSiteSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 24)]
            public string PondSiteSurveyLimits
            {
                get
                {
                    return this.pondSiteSurveyLimitsField;
                }
                set
                {
                    this.pondSiteSurveyLimitsField = value;
                    this.RaisePropertyChanged("PondSiteSurveyLimits");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 25)]
            public bool IsGeotechSurveyRequired
            {
                get
                {
                    return this.isGeotechSurveyRequiredField;
                }
                set
                {
                    this.isGeotechSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsGeotechSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 26)]
            public string GeotechBorings
            {
                get
                {
                    return this.geotechBoringsField;
                }
                set
                {
                    this.geotechBoringsField = value;
                    this.RaisePropertyChanged("GeotechBorings");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 27)]
            public bool IsMiscSurveyRequired
            {
                get
                {
                    return this.isMiscSurveyRequiredField;
                }
                set
                {
                    this.isMiscSurveyRequiredField = value;
                    this.RaisePropertyChanged("IsMiscSurveyRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 28)]
            public string MiscSurveyDetail
            {
                get
                {
                    return this.miscSurveyDetailField;
                }
                set
                {
                    this.miscSurveyDetailField = value;
                    this.RaisePropertyChanged("MiscSurveyDetail");
                }
            }
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.ComponentModel.DesignerCategoryAttribute("code")]
        [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://tempuri.org/")]
        public class SwoUtilitySurveyResult : SwoSurveyResult
        {

            private bool isDesignationRequiredField;

            private string designationTextField;

            private bool isTestHoleRequiredField;

            private string testHolesTextField;

            private int? testHoleCountField;

            [System.Xml.Serialization.XmlElementAttribute(Order = 0)]
            public bool IsDesignationRequired
            {
                get
                {
                    return this.isDesignationRequiredField;
                }
                set
                {
                    this.isDesignationRequiredField = value;
                    this.RaisePropertyChanged("IsDesignationRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 1)]
            public string DesignationText
            {
                get
                {
                    return this.designationTextField;
                }
                set
                {
                    this.designationTextField = value;
                    this.RaisePropertyChanged("DesignationText");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 2)]
            public bool IsTestHoleRequired
            {
                get
                {
                    return this.isTestHoleRequiredField;
                }
                set
                {
                    this.isTestHoleRequiredField = value;
                    this.RaisePropertyChanged("IsTestHoleRequired");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 3)]
            public string TestHolesText
            {
                get
                {
                    return this.testHolesTextField;
                }
                set
                {
                    this.testHolesTextField = value;
                    this.RaisePropertyChanged("TestHolesText");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(IsNullable = true, Order = 4)]
            public int? TestHoleCount
            {
                get
                {
                    return this.testHoleCountField;
                }
                set
                {
                    this.testHoleCountField = value;
                    this.RaisePropertyChanged("TestHoleCount");
                }
            }
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.ComponentModel.DesignerCategoryAttribute("code")]
        [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://tempuri.org/")]
        public class InternalContactResult : StaffMemberResult
        {

            private int internalContactIdField;

            private int internalContactStaffIdField;

            private string contactTypeField;

            private string contactTypeDescriptionField;

            [System.Xml.Serialization.XmlElementAttribute(Order = 0)]
            public int InternalContactId
            {
                get
                {
                    return this.internalContactIdField;
                }
                set
                {
                    this.internalContactIdField = value;
                    this.RaisePropertyChanged("InternalContactId");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 1)]
            public int InternalContactStaffId
            {
                get
                {
                    return this.internalContactStaffIdField;
                }
                set
                {
                    this.internalContactStaffIdField = value;
                    this.RaisePropertyChanged("InternalContactStaffId");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 2)]
            public string ContactType
            {
                get
                {
                    return this.contactTypeField;
                }
                set
                {
                    this.contactTypeField = value;
                    this.RaisePropertyChanged("ContactType");
                }
            }

            [System.Xml.Serialization.XmlElementAttribute(Order = 3)]
            public string ContactTypeDescription
            {
                get
                {
                    return this.contactTypeDescriptionField;
                }
                set
                {
                    this.contactTypeDescriptionField = value;
                    this.RaisePropertyChanged("ContactTypeDescription");
                }
            }
        }
    }
}
