' The top-level Payitem that PayitemCategory holds and 093, 140 and 165 name as
' PayItemDatabaseCore.Payitem, written from 164_PayItemDataBase's Payitem (PayitemCategory.vb).
Imports System.Xml.Serialization
Imports System.CodeDom.Compiler
Imports System.ComponentModel

<GeneratedCodeAttribute("xsd", "2.0.50727.42"), SerializableAttribute(), _
DesignerCategoryAttribute("code"), _
XmlTypeAttribute(AnonymousType:=True)> _
Public Class Payitem

    Private _attributes As New EntityAttributes
    Private _icon As String

    <XmlElementAttribute("Attributes", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attributes() As EntityAttributes
        Get
            Return Me._attributes
        End Get
        Set(ByVal value As EntityAttributes)
            Me._attributes = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
 Public Property Icon() As String
        Get
            Return Me._icon
        End Get
        Set(ByVal value As String)
            Me._icon = value
        End Set
    End Property

    Private ReadOnly Property Count() As Integer
        Get
            ' Eleven is the number of fixed key=value string records written in ResultBuffer, from
            ' PayItem through AlignmentName. For example, an item with 3 adhocs gives 14. The
            ' pairs from LoadAdhocStringPairs are not counted.
            Dim itemCount As Integer = 11
            If Me.Attributes.Adhocs IsNot Nothing Then
                itemCount += Me.Attributes.Adhocs.Count
            End If
            Return itemCount
        End Get
    End Property


    ''' <summary>
    ''' Adds payitem attributes(all) to resultbuffer.
    ''' </summary>
    ''' <param name="AlignmentName">defaults to nothing.  if passed then set Payitem.Attributes.AlignmentName name to alignmentname.
    ''' this is used for crosssections known as surface profiles.</param>
    ''' <returns>Autodesk.AutoCAD.DatabaseServices.ResultBuffer</returns>
    Public Function ResultBuffer(Optional ByVal AlignmentName As String = Nothing) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim results As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = Nothing
        Try
            If AlignmentName IsNot Nothing Then
                ' This changes the item's own attributes, so the new alignment name stays on it
                ' for later calls.
                Me.Attributes.AlignmentName = AlignmentName
            End If

            results = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Dim adhocPairs As StringPairs = Nothing
            adhocPairs = LoadAdhocStringPairs(Me.Attributes)

            ' first record is the schema name
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "ZalroRa"))
            ' 1070 is a 16-bit integer group code. The count comes before the records it
            ' describes.
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1070, Me.Count))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "PayItem=" & Me.Attributes.Id))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "Description=" & Me.Attributes.Description))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "Layer=" & Me.Attributes.Layer))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "Block=" & Me.Attributes.Block))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "ComputeMethod=" & Me.Attributes.ComputeMethod))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "ComputeMethodType=" & Me.Attributes.ComputeMethodType))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "QuantityFactor=" & Me.Attributes.QuantityFactor))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "BlockScale=" & Me.Attributes.BlockScale))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "BlockLibrary=" & Me.Attributes.BlockLibrary))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "CategoryPath=" & Me.Attributes.CategoryPath))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "AlignmentName=" & Me.Attributes.AlignmentName))

            If Me.Attributes.Adhocs IsNot Nothing Then
                For Each s As Adhoc In Me.Attributes.Adhocs
                    ' Fields are joined with commas in the order name, type, locked, value.
                    Dim stmp As String = "adhoc=" & s.Name & "," & s.Type & "," & s.Locked & "," & s.Value
                    results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, stmp))
                Next
            End If

            For Each pair As Object In adhocPairs
                ' The late-bound String1 supplies the group code and String2 the value. These
                ' records come after the counted ones.
                results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(pair.String1, pair.String2))
            Next

        Catch
        End Try

        Return results

    End Function


End Class
