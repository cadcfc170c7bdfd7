Option Strict Off
Option Explicit On


Namespace EntityManager
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class NewDataSet
    
    Private _itemsField() As IntellassemblyDataRecord
    
    <System.Xml.Serialization.XmlElementAttribute("IntellassemblyDataRecord")>  _
    Public Property Items() As IntellassemblyDataRecord()
        Get
            Return Me._itemsField
        End Get
        Set
            Me._itemsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class IntellassemblyDataRecord
    
    Private _corridorSpecialStationsRecordsField As String
    
    Private _baselineRecordsField() As IntellassemblyDataRecord.BaselineRecord
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CorridorSpecialStationsRecords() As String
        Get
            Return Me._corridorSpecialStationsRecordsField
        End Get
        Set
            Me._corridorSpecialStationsRecordsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("BaselineRecord", GetType(IntellassemblyDataRecord.BaselineRecord), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property BaselineRecords() As IntellassemblyDataRecord.BaselineRecord()
        Get
            Return Me._baselineRecordsField
        End Get
        Set
            Me._baselineRecordsField = value
        End Set
    End Property
    
    Public Shared Function Read(ByVal Record As String) As IntellassemblyDataRecord
        Try
            Dim encoding As New System.Text.UnicodeEncoding()
            Using stream As New System.IO.MemoryStream(encoding.GetBytes(Record))
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(IntellassemblyDataRecord))
                Return CType(serializer.Deserialize(stream), IntellassemblyDataRecord)
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return Nothing
    End Function
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class BaselineRecord
        
        Private _corridorObjectIdsField As String
        
        Private _baselineObjectIdField As String
        
        Private _geometryRecordsField() As IntellassemblyDataRecord.BaselineRecord.GeometryRecord
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CorridorObjectIds() As String
            Get
                Return Me._corridorObjectIdsField
            End Get
            Set
                Me._corridorObjectIdsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property BaselineObjectId() As String
            Get
                Return Me._baselineObjectIdField
            End Get
            Set
                Me._baselineObjectIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
         System.Xml.Serialization.XmlArrayItemAttribute("GeometryRecord", GetType(IntellassemblyDataRecord.BaselineRecord.GeometryRecord), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
        Public Property GeometryRecords() As IntellassemblyDataRecord.BaselineRecord.GeometryRecord()
            Get
                Return Me._geometryRecordsField
            End Get
            Set
                Me._geometryRecordsField = value
            End Set
        End Property
        
        <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
         System.SerializableAttribute(),  _
         System.ComponentModel.DesignerCategoryAttribute("code"),  _
         System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
        Public Class GeometryRecord
            
            Private _srcObjectIdField As String
            
            Private _srcObjectTypeField As String
            
            Private _isOffsetTargetCompatibleField As String
            
            Private _codeField As String
            
            Private _frequencyOverrideField As String
            
            Private _srcObjStyleField As String
            
            Private _srcObjLayerField As String
            
            Private _recordDataField() As NameStringValuePair
            
            Private _criticalStationsField() As IntellassemblyDataRecord.BaselineRecord.CriticalStationData
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property SrcObjectId() As String
                Get
                    Return Me._srcObjectIdField
                End Get
                Set
                    Me._srcObjectIdField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property SrcObjectType() As String
                Get
                    Return Me._srcObjectTypeField
                End Get
                Set
                    Me._srcObjectTypeField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property IsOffsetTargetCompatible() As String
                Get
                    Return Me._isOffsetTargetCompatibleField
                End Get
                Set
                    Me._isOffsetTargetCompatibleField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property Code() As String
                Get
                    Return Me._codeField
                End Get
                Set
                    Me._codeField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property FrequencyOverride() As String
                Get
                    Return Me._frequencyOverrideField
                End Get
                Set
                    Me._frequencyOverrideField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property SrcObjStyle() As String
                Get
                    Return Me._srcObjStyleField
                End Get
                Set
                    Me._srcObjStyleField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property SrcObjLayer() As String
                Get
                    Return Me._srcObjLayerField
                End Get
                Set
                    Me._srcObjLayerField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
             System.Xml.Serialization.XmlArrayItemAttribute("NameStringValuePair", GetType(NameStringValuePair), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
            Public Property RecordData() As NameStringValuePair()
                Get
                    Return Me._recordDataField
                End Get
                Set
                    Me._recordDataField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
             System.Xml.Serialization.XmlArrayItemAttribute("CriticalStationData", GetType(IntellassemblyDataRecord.BaselineRecord.CriticalStationData), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
            Public Property CriticalStations() As IntellassemblyDataRecord.BaselineRecord.CriticalStationData()
                Get
                    Return Me._criticalStationsField
                End Get
                Set
                    Me._criticalStationsField = value
                End Set
            End Property
        End Class
        
        <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
         System.SerializableAttribute(),  _
         System.ComponentModel.DesignerCategoryAttribute("code"),  _
         System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
        Public Class CriticalStationData
            
            Private _stationField As String
            
            Private _offsetToBaselineField As String
            
            Private _elevationField As String
            
            Private _bulgeField As String
            
            Private _typeCodeField As String
            
            Private _subTypeCodeField As String
            
            Private _segmentFrequencyOverrideField As String
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property Station() As String
                Get
                    Return Me._stationField
                End Get
                Set
                    Me._stationField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property OffsetToBaseline() As String
                Get
                    Return Me._offsetToBaselineField
                End Get
                Set
                    Me._offsetToBaselineField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property Elevation() As String
                Get
                    Return Me._elevationField
                End Get
                Set
                    Me._elevationField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property Bulge() As String
                Get
                    Return Me._bulgeField
                End Get
                Set
                    Me._bulgeField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property TypeCode() As String
                Get
                    Return Me._typeCodeField
                End Get
                Set
                    Me._typeCodeField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property SubTypeCode() As String
                Get
                    Return Me._subTypeCodeField
                End Get
                Set
                    Me._subTypeCodeField = value
                End Set
            End Property
            
            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
            Public Property SegmentFrequencyOverride() As String
                Get
                    Return Me._segmentFrequencyOverrideField
                End Get
                Set
                    Me._segmentFrequencyOverrideField = value
                End Set
            End Property
        End Class
    End Class
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class NameStringValuePair
    
    Private _nameField As String
    
    Private _valueField As String
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Name() As String
        Get
            Return Me._nameField
        End Get
        Set
            Me._nameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Value() As String
        Get
            Return Me._valueField
        End Get
        Set
            Me._valueField = value
        End Set
    End Property
    
    Public Overrides Function ToString() As String
        Return "Adhoc " + Me.Name + "=" + Me.Value
    End Function
End Class
End Namespace
