namespace CreateProject.PSE_ExportDataService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class SwoRowStakingSurveyResult : SwoSurveyResult {
        
        private bool isRightOfWayRequiredField;
        
        private string rightOfWayTextField;
        
        private bool isParcelStakingRequiredField;
        
        private string parcelStakingTextField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public bool IsRightOfWayRequired {
            get {
                return this.isRightOfWayRequiredField;
            }
            set {
                this.isRightOfWayRequiredField = value;
                this.RaisePropertyChanged("IsRightOfWayRequired");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string RightOfWayText {
            get {
                return this.rightOfWayTextField;
            }
            set {
                this.rightOfWayTextField = value;
                this.RaisePropertyChanged("RightOfWayText");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public bool IsParcelStakingRequired {
            get {
                return this.isParcelStakingRequiredField;
            }
            set {
                this.isParcelStakingRequiredField = value;
                this.RaisePropertyChanged("IsParcelStakingRequired");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string ParcelStakingText {
            get {
                return this.parcelStakingTextField;
            }
            set {
                this.parcelStakingTextField = value;
                this.RaisePropertyChanged("ParcelStakingText");
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class SwoAerialSurveyResult : SwoSurveyResult {
        
        private bool isPlainimetricRequiredField;
        
        private string plainimetricLimitsField;
        
        private string plainimetricScaleField;
        
        private bool isRasterImageRequiredField;
        
        private string rasterImageTypeCodeField;
        
        private string rasterImageTypeDescriptionField;
        
        private string rasterImageResolutionCodeField;
        
        private string rasterImageResolutionDescriptionField;
        
        private string rasterImageLimitsField;
        
        private string rasterImageScaleField;
        
        private bool isDigitalTerrainRequiredField;
        
        private string digitalTerrainLpfwField;
        
        private string digitalTerrainCertifiedToCodeField;
        
        private string digitalTerrainCertifiedToDescriptionField;
        
        private string digitalTerrainLimitsField;
        
        private bool isCrossSectionRequiredField;
        
        private string crossSectionLpfwField;
        
        private string crossSectionCertifiedToCodeField;
        
        private string crossSectionCertifiedToDescriptionField;
        
        private string crossSectionLimitsField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public bool IsPlainimetricRequired {
            get {
                return this.isPlainimetricRequiredField;
            }
            set {
                this.isPlainimetricRequiredField = value;
                this.RaisePropertyChanged("IsPlainimetricRequired");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string PlainimetricLimits {
            get {
                return this.plainimetricLimitsField;
            }
            set {
                this.plainimetricLimitsField = value;
                this.RaisePropertyChanged("PlainimetricLimits");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string PlainimetricScale {
            get {
                return this.plainimetricScaleField;
            }
            set {
                this.plainimetricScaleField = value;
                this.RaisePropertyChanged("PlainimetricScale");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public bool IsRasterImageRequired {
            get {
                return this.isRasterImageRequiredField;
            }
            set {
                this.isRasterImageRequiredField = value;
                this.RaisePropertyChanged("IsRasterImageRequired");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string RasterImageTypeCode {
            get {
                return this.rasterImageTypeCodeField;
            }
            set {
                this.rasterImageTypeCodeField = value;
                this.RaisePropertyChanged("RasterImageTypeCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string RasterImageTypeDescription {
            get {
                return this.rasterImageTypeDescriptionField;
            }
            set {
                this.rasterImageTypeDescriptionField = value;
                this.RaisePropertyChanged("RasterImageTypeDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string RasterImageResolutionCode {
            get {
                return this.rasterImageResolutionCodeField;
            }
            set {
                this.rasterImageResolutionCodeField = value;
                this.RaisePropertyChanged("RasterImageResolutionCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string RasterImageResolutionDescription {
            get {
                return this.rasterImageResolutionDescriptionField;
            }
            set {
                this.rasterImageResolutionDescriptionField = value;
                this.RaisePropertyChanged("RasterImageResolutionDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string RasterImageLimits {
            get {
                return this.rasterImageLimitsField;
            }
            set {
                this.rasterImageLimitsField = value;
                this.RaisePropertyChanged("RasterImageLimits");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string RasterImageScale {
            get {
                return this.rasterImageScaleField;
            }
            set {
                this.rasterImageScaleField = value;
                this.RaisePropertyChanged("RasterImageScale");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public bool IsDigitalTerrainRequired {
            get {
                return this.isDigitalTerrainRequiredField;
            }
            set {
                this.isDigitalTerrainRequiredField = value;
                this.RaisePropertyChanged("IsDigitalTerrainRequired");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string DigitalTerrainLpfw {
            get {
                return this.digitalTerrainLpfwField;
            }
            set {
                this.digitalTerrainLpfwField = value;
                this.RaisePropertyChanged("DigitalTerrainLpfw");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public string DigitalTerrainCertifiedToCode {
            get {
                return this.digitalTerrainCertifiedToCodeField;
            }
            set {
                this.digitalTerrainCertifiedToCodeField = value;
                this.RaisePropertyChanged("DigitalTerrainCertifiedToCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string DigitalTerrainCertifiedToDescription {
            get {
                return this.digitalTerrainCertifiedToDescriptionField;
            }
            set {
                this.digitalTerrainCertifiedToDescriptionField = value;
                this.RaisePropertyChanged("DigitalTerrainCertifiedToDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public string DigitalTerrainLimits {
            get {
                return this.digitalTerrainLimitsField;
            }
            set {
                this.digitalTerrainLimitsField = value;
                this.RaisePropertyChanged("DigitalTerrainLimits");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public bool IsCrossSectionRequired {
            get {
                return this.isCrossSectionRequiredField;
            }
            set {
                this.isCrossSectionRequiredField = value;
                this.RaisePropertyChanged("IsCrossSectionRequired");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string CrossSectionLpfw {
            get {
                return this.crossSectionLpfwField;
            }
            set {
                this.crossSectionLpfwField = value;
                this.RaisePropertyChanged("CrossSectionLpfw");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string CrossSectionCertifiedToCode {
            get {
                return this.crossSectionCertifiedToCodeField;
            }
            set {
                this.crossSectionCertifiedToCodeField = value;
                this.RaisePropertyChanged("CrossSectionCertifiedToCode");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public string CrossSectionCertifiedToDescription {
            get {
                return this.crossSectionCertifiedToDescriptionField;
            }
            set {
                this.crossSectionCertifiedToDescriptionField = value;
                this.RaisePropertyChanged("CrossSectionCertifiedToDescription");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public string CrossSectionLimits {
            get {
                return this.crossSectionLimitsField;
            }
            set {
                this.crossSectionLimitsField = value;
                this.RaisePropertyChanged("CrossSectionLimits");
            }
        }
    }
}
