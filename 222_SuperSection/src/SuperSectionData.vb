''' <summary>
''' The section's input, the root of the data file (SuperSectionData.xml beside the program, or a saved *.ssx): slab,
''' beams, reinforcing (their classes are in MasterDataSet.Designer.vb) and the drawing options and labels.
''' </summary>
<System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
Public Class SuperSectionData

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Slab As SuperSectionDataSlab

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Beams As SuperSectionDataBeams

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Reinforcing As SuperSectionDataReinforcing

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Options As SuperSectionDataOptions

    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),
     System.Xml.Serialization.XmlArrayItemAttribute("Label", GetType(SuperSectionDataLabelsLabel), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)>
    Public Property Labels As SuperSectionDataLabelsLabel()

    ''' <summary>
    ''' Loads the data from fname. It returns Nothing when the file can't be opened or doesn't match this type, after
    ''' showing a message box, as SuperSectionSettings.Read does.
    ''' </summary>
    Public Shared Function Read(ByVal fname As String) As SuperSectionData
        Dim fstm As System.IO.FileStream = Nothing
        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(SuperSectionData))
            fstm = New System.IO.FileStream(fname, IO.FileMode.Open, IO.FileAccess.Read)
            Return CType(x.Deserialize(fstm), SuperSectionData)
        Catch ex As System.Exception
            MsgBox("Error in SuperSectionData.Read routine" & vbLf & ex.Message)
            Return Nothing
        Finally
            If fstm IsNot Nothing Then fstm.Close()
        End Try
    End Function

    ''' <summary>
    ''' Saves the data to fname, replacing any existing file; a failure throws to the caller.
    ''' </summary>
    Public Sub Write(ByVal fname As String)
        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(SuperSectionData))
        Using fstm As New System.IO.StreamWriter(fname, False)
            x.Serialize(fstm, Me)
        End Using
    End Sub
End Class

''' <summary>
''' The drawing options of the data file: which dimensions to draw, the diaphragm type ("intermediate" or "end") and the
''' texts of the section's labels.
''' </summary>
<System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class SuperSectionDataOptions
    Public Property DrawBeamDimensions As Boolean
    Public Property DrawDeckDimensions As Boolean
    Public Property DiaphragmType As String
    Public Property TitleLabel As String
    Public Property CenterlineLabel As String
    Public Property LongitudinalBarQuantityLabel As String
    Public Property ContinuityBarQuantityLabel As String
    Public Property ContinuityBarLabel As String
    Public Property TransverseBarLabel As String
    Public Property LongitudinalBarLabel As String
    Public Property LongitudinalBarLabel2 As String
    Public Property DistributionBarLabel As String
End Class
