<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataSlab
    
    Private uniformSlopeField As Boolean
    
    Private uniformDeckSlopeField As Double
    
    Private deckWidthField As Double
    
    Private slabThicknessField As Double
    
    Private PGLField As Double
    
    Private leftSlabField As SuperSectionDataSlabLeftSlab
    
    Private rightSlabField As SuperSectionDataSlabRightSlab
    
    Private medianField As SuperSectionDataSlabMedian
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property UniformSlope() As Boolean
        Get
            Return Me.uniformSlopeField
        End Get
        Set
            Me.uniformSlopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property UniformDeckSlope() As Double
        Get
            Return Me.uniformDeckSlopeField
        End Get
        Set
            Me.uniformDeckSlopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DeckWidth() As Double
        Get
            Return Me.deckWidthField
        End Get
        Set
            Me.deckWidthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SlabThickness() As Double
        Get
            Return Me.slabThicknessField
        End Get
        Set
            Me.slabThicknessField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property PGL() As Double
        Get
            Return Me.PGLField
        End Get
        Set
            Me.PGLField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("LeftSlab", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LeftSlab() As SuperSectionDataSlabLeftSlab
        Get
            Return Me.leftSlabField
        End Get
        Set
            Me.leftSlabField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("RightSlab", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RightSlab() As SuperSectionDataSlabRightSlab
        Get
            Return Me.rightSlabField
        End Get
        Set
            Me.rightSlabField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Median", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Median() As SuperSectionDataSlabMedian
        Get
            Return Me.medianField
        End Get
        Set
            Me.medianField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataSlabLeftSlab
    
    Private slopeField As Double
    
    Private gutterField As Double
    
    Private barrierField As String
    
    Private sidewalkSlopeField As Double
    
    Private sidewalkDeckBreakField As Boolean
    
    Private copingField As Double
    
    Private pedBikeRailingField As String
    
    Private raisedSidewalkField As String
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RaisedSidewalk() As String
        Get
            Return Me.raisedSidewalkField
        End Get
        Set
            Me.raisedSidewalkField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Slope() As Double
        Get
            Return Me.slopeField
        End Get
        Set
            Me.slopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Gutter() As Double
        Get
            Return Me.gutterField
        End Get
        Set
            Me.gutterField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Barrier() As String
        Get
            Return Me.barrierField
        End Get
        Set
            Me.barrierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SidewalkSlope() As Double
        Get
            Return Me.sidewalkSlopeField
        End Get
        Set
            Me.sidewalkSlopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SidewalkDeckBreak() As Boolean
        Get
            Return Me.sidewalkDeckBreakField
        End Get
        Set
            Me.sidewalkDeckBreakField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Coping() As Double
        Get
            Return Me.copingField
        End Get
        Set
            Me.copingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property PedBikeRailing() As String
        Get
            Return Me.pedBikeRailingField
        End Get
        Set
            Me.pedBikeRailingField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataSlabRightSlab
    
    Private slopeField As Double
    
    Private gutterField As Double
    
    Private barrierField As String
    
    Private sidewalkSlopeField As Double
    
    Private sidewalkDeckBreakField As Boolean
    
    Private copingField As Double
    
    Private pedBikeRailingField As String
    
    Private raisedSidewalkField As String
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RaisedSidewalk() As String
        Get
            Return Me.raisedSidewalkField
        End Get
        Set
            Me.raisedSidewalkField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Slope() As Double
        Get
            Return Me.slopeField
        End Get
        Set
            Me.slopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Gutter() As Double
        Get
            Return Me.gutterField
        End Get
        Set
            Me.gutterField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Barrier() As String
        Get
            Return Me.barrierField
        End Get
        Set
            Me.barrierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SidewalkSlope() As Double
        Get
            Return Me.sidewalkSlopeField
        End Get
        Set
            Me.sidewalkSlopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SidewalkDeckBreak() As Boolean
        Get
            Return Me.sidewalkDeckBreakField
        End Get
        Set
            Me.sidewalkDeckBreakField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Coping() As Double
        Get
            Return Me.copingField
        End Get
        Set
            Me.copingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property PedBikeRailing() As String
        Get
            Return Me.pedBikeRailingField
        End Get
        Set
            Me.pedBikeRailingField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataSlabMedian
    
    Private drawMedianField As Boolean
    
    Private locationField As Double
    
    Private barrierField As String
    
    Private separatorField As String
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DrawMedian() As Boolean
        Get
            Return Me.drawMedianField
        End Get
        Set
            Me.drawMedianField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Location() As Double
        Get
            Return Me.locationField
        End Get
        Set
            Me.locationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Barrier() As String
        Get
            Return Me.barrierField
        End Get
        Set
            Me.barrierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Separator() As String
        Get
            Return Me.separatorField
        End Get
        Set
            Me.separatorField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataBeams
    
    Private beamTypeField As String
    
    Private mainBeamsField As String
    
    Private leftFasciaBeamField As String
    
    Private rightFasciaBeamField As String
    
    Private leftBeamOffsetField As Double
    
    Private rightBeamOffsetField As Double
    
    Private ConstantBeamSpacingField As Boolean
    
    Private DrawBeamsField As Boolean
    
    Private FlatSlabField As Boolean
    
    Private numberOfBeamsField As Integer
    
    Private steelGirdersField() As SuperSectionDataBeamsSteelGirdersSteelGirder
    
    Private beamSpacingsField() As SuperSectionDataBeamsBeamSpacingsSpacing
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property NumberOfBeams() As Integer
        Get
            Return Me.numberOfBeamsField
        End Get
        Set
            Me.numberOfBeamsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BeamType() As String
        Get
            Return Me.beamTypeField
        End Get
        Set
            Me.beamTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property MainBeams() As String
        Get
            Return Me.mainBeamsField
        End Get
        Set
            Me.mainBeamsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LeftFasciaBeam() As String
        Get
            Return Me.leftFasciaBeamField
        End Get
        Set
            Me.leftFasciaBeamField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RightFasciaBeam() As String
        Get
            Return Me.rightFasciaBeamField
        End Get
        Set
            Me.rightFasciaBeamField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LeftBeamOffset() As Double
        Get
            Return Me.leftBeamOffsetField
        End Get
        Set
            Me.leftBeamOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RightBeamOffset() As Double
        Get
            Return Me.rightBeamOffsetField
        End Get
        Set
            Me.rightBeamOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property ConstantBeamSpacing() As Boolean
        Get
            Return Me.ConstantBeamSpacingField
        End Get
        Set
            Me.ConstantBeamSpacingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DrawBeams() As Boolean
        Get
            Return Me.DrawBeamsField
        End Get
        Set
            Me.DrawBeamsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property FlatSlab() As Boolean
        Get
            Return Me.FlatSlabField
        End Get
        Set
            Me.FlatSlabField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("SteelGirder", GetType(SuperSectionDataBeamsSteelGirdersSteelGirder), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property SteelGirders() As SuperSectionDataBeamsSteelGirdersSteelGirder()
        Get
            Return Me.steelGirdersField
        End Get
        Set
            Me.steelGirdersField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Spacing", GetType(SuperSectionDataBeamsBeamSpacingsSpacing), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BeamSpacings() As SuperSectionDataBeamsBeamSpacingsSpacing()
        Get
            Return Me.beamSpacingsField
        End Get
        Set
            Me.beamSpacingsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataBeamsSteelGirdersSteelGirder
    
    Private slabThicknessField As Double
    
    Private topFlangeWidthField As Double
    
    Private topFlangeThicknessField As Double
    
    Private webHeightField As Double
    
    Private webThicknessField As Double
    
    Private bottomFlangeThicknessField As Double
    
    Private bottomFlangeWidthField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SlabThickness() As Double
        Get
            Return Me.slabThicknessField
        End Get
        Set
            Me.slabThicknessField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TopFlangeWidth() As Double
        Get
            Return Me.topFlangeWidthField
        End Get
        Set
            Me.topFlangeWidthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TopFlangeThickness() As Double
        Get
            Return Me.topFlangeThicknessField
        End Get
        Set
            Me.topFlangeThicknessField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property WebHeight() As Double
        Get
            Return Me.webHeightField
        End Get
        Set
            Me.webHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property WebThickness() As Double
        Get
            Return Me.webThicknessField
        End Get
        Set
            Me.webThicknessField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BottomFlangeThickness() As Double
        Get
            Return Me.bottomFlangeThicknessField
        End Get
        Set
            Me.bottomFlangeThicknessField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BottomFlangeWidth() As Double
        Get
            Return Me.bottomFlangeWidthField
        End Get
        Set
            Me.bottomFlangeWidthField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataBeamsBeamSpacingsSpacing
    
    Private valueField As Double
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As Double
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataReinforcing
    
    Private slabReinforcingField As SuperSectionDataReinforcingSlabReinforcing
    
    Private diaphragmReinforcingField As SuperSectionDataReinforcingDiaphragmReinforcing
    
    <System.Xml.Serialization.XmlElementAttribute("SlabReinforcing", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SlabReinforcing() As SuperSectionDataReinforcingSlabReinforcing
        Get
            Return Me.slabReinforcingField
        End Get
        Set
            Me.slabReinforcingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DiaphragmReinforcing", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DiaphragmReinforcing() As SuperSectionDataReinforcingDiaphragmReinforcing
        Get
            Return Me.diaphragmReinforcingField
        End Get
        Set
            Me.diaphragmReinforcingField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataReinforcingSlabReinforcing
    
    Private drawReinforcingField As Boolean
    
    Private traditionalEmpiricalField As String
    
    Private topCoverField As Double
    
    Private mainBarsField As String
    
    Private temperatureSpacingField As Double
    
    Private temperatureBarSizeField As String
    
    Private temperatureSpacingTypeField As String
    
    Private continuityBarsField As String
    
    Private continuityBarSizeField As String
    
    Private distributionBarsField As String
    
    Private distributionSpacingField As Double
    
    Private distributionSpacingTypeField As String
    
    Private bottomCoverField As Double
    
    Private cantileverBarsField As Boolean
    
    Private leftCopingCoverField As Double
    
    Private rightCopingCoverField As Double
    
    Private leftCopingSteelCoverField As Double
    
    Private rightCopingSteelCoverField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DrawReinforcing() As Boolean
        Get
            Return Me.drawReinforcingField
        End Get
        Set
            Me.drawReinforcingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TraditionalEmpirical() As String
        Get
            Return Me.traditionalEmpiricalField
        End Get
        Set
            Me.traditionalEmpiricalField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TopCover() As Double
        Get
            Return Me.topCoverField
        End Get
        Set
            Me.topCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property MainBars() As String
        Get
            Return Me.mainBarsField
        End Get
        Set
            Me.mainBarsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TemperatureSpacing() As Double
        Get
            Return Me.temperatureSpacingField
        End Get
        Set
            Me.temperatureSpacingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TemperatureBarSize() As String
        Get
            Return Me.temperatureBarSizeField
        End Get
        Set
            Me.temperatureBarSizeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TemperatureSpacingType() As String
        Get
            Return Me.temperatureSpacingTypeField
        End Get
        Set
            Me.temperatureSpacingTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property ContinuityBars() As String
        Get
            Return Me.continuityBarsField
        End Get
        Set
            Me.continuityBarsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property ContinuityBarSize() As String
        Get
            Return Me.continuityBarSizeField
        End Get
        Set
            Me.continuityBarSizeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DistributionBars() As String
        Get
            Return Me.distributionBarsField
        End Get
        Set
            Me.distributionBarsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DistributionSpacing() As Double
        Get
            Return Me.distributionSpacingField
        End Get
        Set
            Me.distributionSpacingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DistributionSpacingType() As String
        Get
            Return Me.distributionSpacingTypeField
        End Get
        Set
            Me.distributionSpacingTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BottomCover() As Double
        Get
            Return Me.bottomCoverField
        End Get
        Set
            Me.bottomCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LeftCopingCover() As Double
        Get
            Return Me.leftCopingCoverField
        End Get
        Set
            Me.leftCopingCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RightCopingCover() As Double
        Get
            Return Me.rightCopingCoverField
        End Get
        Set
            Me.rightCopingCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LeftCopingSteelCover() As Double
        Get
            Return Me.leftCopingSteelCoverField
        End Get
        Set
            Me.leftCopingSteelCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RightCopingSteelCover() As Double
        Get
            Return Me.rightCopingSteelCoverField
        End Get
        Set
            Me.rightCopingSteelCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CantileverBars() As Boolean
        Get
            Return Me.cantileverBarsField
        End Get
        Set
            Me.cantileverBarsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataReinforcingDiaphragmReinforcing
    
    Private drawReinforcingField As Boolean
    
    Private drawConcreteField As Boolean
    
    Private horizontalSpacingField As Double
    
    Private stirrupSpacingField As Double
    
    Private skewAngleField As Double
    
    Private bottomCoverField As Double
    
    Private insertBarLengthField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DrawReinforcing() As Boolean
        Get
            Return Me.drawReinforcingField
        End Get
        Set
            Me.drawReinforcingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DrawConcrete() As Boolean
        Get
            Return Me.drawConcreteField
        End Get
        Set
            Me.drawConcreteField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property HorizontalSpacing() As Double
        Get
            Return Me.horizontalSpacingField
        End Get
        Set
            Me.horizontalSpacingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property StirrupSpacing() As Double
        Get
            Return Me.stirrupSpacingField
        End Get
        Set
            Me.stirrupSpacingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SkewAngle() As Double
        Get
            Return Me.skewAngleField
        End Get
        Set
            Me.skewAngleField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BottomCover() As Double
        Get
            Return Me.bottomCoverField
        End Get
        Set
            Me.bottomCoverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property InsertBarLength() As Double
        Get
            Return Me.insertBarLengthField
        End Get
        Set
            Me.insertBarLengthField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionDataLabelsLabel
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class NewDataSet
    
    Private itemsField() As SuperSectionData
    
    <System.Xml.Serialization.XmlElementAttribute("SuperSectionData")>  _
    Public Property Items() As SuperSectionData()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class Barrier
    
    Private labelField As String
    
    Private cellNameField As String
    
    Private widthField As Double
    
    Private backHeightField As Double
    
    Private minDeckThicknessField As Double
    
    Private copingOffsetField As Double
    
    Private gutterOffsetField As Double
    
    Private frontDimPointXField As Double
    
    Private frontDimPointYField As Double
    
    Private rearDimPointXField As Double
    
    Private rearDimPointYField As Double
    
    Private shimField As Boolean
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Label() As String
        Get
            Return Me.labelField
        End Get
        Set
            Me.labelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CellName() As String
        Get
            Return Me.cellNameField
        End Get
        Set
            Me.cellNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Width() As Double
        Get
            Return Me.widthField
        End Get
        Set
            Me.widthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BackHeight() As Double
        Get
            Return Me.backHeightField
        End Get
        Set
            Me.backHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property MinDeckThickness() As Double
        Get
            Return Me.minDeckThicknessField
        End Get
        Set
            Me.minDeckThicknessField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CopingOffset() As Double
        Get
            Return Me.copingOffsetField
        End Get
        Set
            Me.copingOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property GutterOffset() As Double
        Get
            Return Me.gutterOffsetField
        End Get
        Set
            Me.gutterOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property FrontDimPointX() As Double
        Get
            Return Me.frontDimPointXField
        End Get
        Set
            Me.frontDimPointXField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property FrontDimPointY() As Double
        Get
            Return Me.frontDimPointYField
        End Get
        Set
            Me.frontDimPointYField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RearDimPointX() As Double
        Get
            Return Me.rearDimPointXField
        End Get
        Set
            Me.rearDimPointXField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RearDimPointY() As Double
        Get
            Return Me.rearDimPointYField
        End Get
        Set
            Me.rearDimPointYField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Shim() As Boolean
        Get
            Return Me.shimField
        End Get
        Set
            Me.shimField = value
        End Set
    End Property
End Class
