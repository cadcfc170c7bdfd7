''' <summary>
''' XML-backed settings model for the super section: nested classes mirror the XML elements so that
''' XmlSerializer can turn a settings file into an object graph and write it back.
''' SuperSectionSettings is the root and the only type with file I/O. Its shared Read deserializes a
''' whole file and returns Nothing on any error after showing a message box. Its shared Write
''' serializes a graph to a file, returns Nothing on success and the error text on failure. Every
''' other class here is a plain property bag filled by the serializer, reached through the root's
''' public fields and the array and nested-object properties of those types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class SideWalk
    Inherits Object

    ''' <summary>
    ''' Backing fields start as Nothing (strings) or 0 (doubles), and keep those values whenever the
    ''' matching element is absent from the file, because XmlSerializer only assigns members it
    ''' finds.
    ''' </summary>
    Private labelField As String

    Private cellNameField As String

    ''' <summary>
    ''' XmlSerializer writes doubles with invariant formatting, so a Height of 3.5 becomes
    ''' &lt;Height&gt;3.5&lt;/Height&gt; whatever the machine's locale is, and reading expects the
    ''' same form.
    ''' </summary>
    Private heightField As Double

    Private widthField As Double

    ''' <summary>
    ''' Unqualified form writes the child element without a namespace prefix, which matches the
    ''' root's empty namespace. Renaming the property renames the element and breaks existing files.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Label() As String
        Get
            Return Me.labelField
        End Get
        Set(ByVal value As String)
            Me.labelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CellName() As String
        Get
            Return Me.cellNameField
        End Get
        Set(ByVal value As String)
            Me.cellNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Height() As Double
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Double)
            Me.heightField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property
End Class


''' <summary>
''' Pairs a bar size with a callout text. It appears once as the root's &lt;Bar&gt; element and as
''' the item type of every steel list in the reinforcing standards. Its XmlRoot attribute also lets
''' a single Bar be read or written as a document of its own.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class Bar
    Inherits Object

    Private barSizeField As String

    Private calloutField As String

    ''' <summary>
    ''' BarSize is kept as text, not a number, so any label the file holds is carried through
    ''' unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BarSize() As String
        Get
            Return Me.barSizeField
        End Get
        Set(ByVal value As String)
            Me.barSizeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Callout() As String
        Get
            Return Me.calloutField
        End Get
        Set(ByVal value As String)
            Me.calloutField = value
        End Set
    End Property
End Class


''' <summary>
''' Root of the settings document. Because the root namespace is empty and IsNullable is False, the
''' file must start with a plain &lt;SuperSectionSettings&gt; element; any other root makes
''' Deserialize throw, which Read then reports.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class SuperSectionSettings
    Inherits Object
    
    ''' <summary>
    ''' Public fields are serialized just like properties. The string in each XmlElement attribute
    ''' fixes the XML name, so the field's own name, such as the lower-case beamstandardsField,
    ''' never appears in the file.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Bar")>  _
    Public BarField As Bar
    
    ''' <summary>
    ''' Barrier's members are defined elsewhere. The same type is also the item type of three
    ''' barrier lists in DeckStandards.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Barrier")>  _
    Public BarrierField As Barrier
    
    ''' <summary>
    ''' A missing &lt;BeamStandards&gt; element leaves this field Nothing, so code that reads nested
    ''' values has to check for Nothing first.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("BeamStandards")>  _
    Public beamstandardsField As SuperSectionSettingsBeamStandards
    
    <System.Xml.Serialization.XmlElementAttribute("DeckStandards")>  _
    Public SuperSectionSettingsDeckStandardsField As SuperSectionSettingsDeckStandards
    
    <System.Xml.Serialization.XmlElementAttribute("DrawingOptions")>  _
    Public SuperSectionSettingsDrawingOptionsField As SuperSectionSettingsDrawingOptions
    
    <System.Xml.Serialization.XmlElementAttribute("ReinforcingStandards")>  _
    Public SuperSectionSettingsReinforcingStandardsField As SuperSectionSettingsReinforcingStandards
    
    <System.Xml.Serialization.XmlElementAttribute("Symbologies")>  _
    Public SuperSectionSettingsSymbologiesField As SuperSectionSettingsSymbologies
    
    ''' <summary>
    ''' The element name DiaphragmSettings differs from the field name, so searches by XML name must
    ''' use the attribute text.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DiaphragmSettings")>  _
    Public SuperSectionSettingsDiaphragmSettingsField As SuperSectionDiaphragmSettings
    
    ''' <summary>
    ''' Opens the named file read-only, deserializes the whole graph and returns it. On any
    ''' exception it shows the message in a modal dialog and returns Nothing, so callers get no
    ''' exception and must test the result instead.
    ''' </summary>
    Public Shared Function Read(ByVal fname As String) As SuperSectionSettings
        ' Declared outside the Try so that Finally can reach it. It stays Nothing when the
        ' serializer or the FileStream constructor throws, which is why the Finally checks it
        ' before closing.
        Dim fstm As System.IO.FileStream
        Try
            ' A fresh serializer is built on every call. No serializer instance is kept between
            ' calls.
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(SuperSectionSettings))
            ' FileMode.Open requires the file to exist; a missing file or a bad path throws here
            ' and goes straight to the Catch block.
            fstm = New System.IO.FileStream(fname, IO.FileMode.Open, IO.FileAccess.Read)
            ' Malformed XML or a wrong root element makes Deserialize throw
            ' InvalidOperationException. Elements it does not recognise are skipped silently and
            ' leave their members at default values.
            Return CType(x.Deserialize(fstm), SuperSectionSettings)
        Catch ex As System.Exception
            ' MsgBox blocks the calling thread until the user closes it, so Read is only suitable
            ' where a UI can show the dialog. The text combines a fixed heading with the exception
            ' message, separated by a line feed.
            MsgBox("Error in SuperSectionSettings.Read routine" & vbLf & ex.Message)
            Return Nothing
        Finally
            ' Finally runs after the return value has been computed, so the file handle is
            ' released on success and on failure alike.
            If fstm IsNot Nothing Then fstm.Close()
        End Try
    End Function

    ''' <summary>
    ''' Serializes ssSettings to fname. The result follows the opposite convention from Read:
    ''' Nothing means success and a non-Nothing string is the exception message. No dialog is shown,
    ''' so reporting the error is up to the caller.
    ''' </summary>
    Public Shared Function Write(ByVal fname As String, ByVal ssSettings As SuperSectionSettings) As String
        Dim fstm As System.IO.StreamWriter
        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(SuperSectionSettings))
            ' Passing False for append truncates an existing file or creates a new one.
            ' StreamWriter writes UTF-8 by default.
            fstm = New System.IO.StreamWriter(fname, False)
            x.Serialize(fstm, ssSettings)
            Return Nothing
        Catch ex As System.Exception
            ' Only the message text is returned; the exception type and stack trace are discarded
            ' here.
            Return ex.Message
        Finally
            ' If the StreamWriter constructor threw, fstm is Nothing and Close raises an
            ' exception. The empty Catch absorbs that, as well as any error from the final flush
            ' that Close performs, so the message from the outer Catch is what gets returned.
            Try
                fstm.Close()
            Catch
            End Try
        End Try
    End Function
End Class


''' <summary>
''' Holds the beam defaults and the catalogue of concrete beams. It has no XmlRoot and is reached
''' only as the root's &lt;BeamStandards&gt; element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsBeamStandards
    Inherits Object
    
    Private defaultConcreteBeamField As String
    
    ''' <summary>
    ''' The field name uses a lower-case u, but the XML element is &lt;BuildUp&gt;, taken from the
    ''' property name below.
    ''' </summary>
    Private buildupField As Double
    
    ''' <summary>
    ''' Nothing when the &lt;ConcreteBeams&gt; wrapper is absent. When the wrapper is present, it
    ''' holds one entry per &lt;Beam&gt; child, in file order.
    ''' </summary>
    Private concreteBeamsField() As SuperSectionSettingsBeamStandardsConcreteBeamsBeam
    
    Private steelGirderLipField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultConcreteBeam() As String
        Get
            Return Me.defaultConcreteBeamField
        End Get
        Set(ByVal value As String)
            Me.defaultConcreteBeamField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SteelGirderLip() As Double
        Get
            Return Me.steelGirderLipField
        End Get
        Set(ByVal value As Double)
            Me.steelGirderLipField = value
        End Set
    End Property

    ''' <summary>
    ''' Element order inside BeamStandards follows declaration order on write, so these properties
    ''' appear in the file in the order given in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BuildUp() As Double
        Get
            Return Me.buildupField
        End Get
        Set(ByVal value As Double)
            Me.buildupField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlArray produces a wrapper element named after the property, with XmlArrayItem children
    ''' named Beam. For example,
    ''' &lt;ConcreteBeams&gt;&lt;Beam&gt;…&lt;/Beam&gt;&lt;Beam&gt;…&lt;/Beam&gt;&lt;/ConcreteBeams&gt;
    ''' reads as an array of two. IsNullable False means Nothing entries are left out on write
    ''' rather than written as nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Beam", GetType(SuperSectionSettingsBeamStandardsConcreteBeamsBeam), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property ConcreteBeams() As SuperSectionSettingsBeamStandardsConcreteBeamsBeam()
        Get
            Return Me.concreteBeamsField
        End Get
        Set(ByVal value As SuperSectionSettingsBeamStandardsConcreteBeamsBeam())
            Me.concreteBeamsField = value
        End Set
    End Property
End Class


''' <summary>
''' One catalogue entry of a concrete beam profile: a label and cell name, dimensional doubles, and
''' text-valued placement data. Instances are created by the serializer for each &lt;Beam&gt; child
''' of &lt;ConcreteBeams&gt;.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsBeamStandardsConcreteBeamsBeam
    Inherits Object
    
    ''' <summary>
    ''' Label and CellName map to their own child elements. An absent element leaves the value
    ''' Nothing, so lookups by label must allow for that.
    ''' </summary>
    Private labelField As String
    
    Private cellNameField As String
    
    ''' <summary>
    ''' Width, Height, BottomWidth and BottomFlangeHeight are stored as doubles and written with
    ''' invariant formatting, for example 0.75 rather than 0,75.
    ''' </summary>
    Private widthField As Double
    
    Private heightField As Double
    
    Private bottomWidthField As Double
    
    Private bottomFlangeHeightField As Double
    
    Private webThicknessField As Double
    
    ''' <summary>
    ''' The element names keep the spelling Diaprhagm exactly as written. A file that spells them
    ''' differently is not rejected; the serializer skips those elements and the values keep their
    ''' defaults.
    ''' </summary>
    Private DiaprhagmYPtField As Double
    
    Private LeftDiaprhagmXPtField As Double

    Private RightDiaprhagmXPtField As Double

    ''' <summary>
    ''' InsertBarLocations is a single text element. Any structure inside it is left for other code
    ''' to parse.
    ''' </summary>
    Private InsertBarLocationsField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Label() As String
        Get
            Return Me.labelField
        End Get
        Set(ByVal value As String)
            Me.labelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CellName() As String
        Get
            Return Me.cellNameField
        End Get
        Set(ByVal value As String)
            Me.cellNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Height() As Double
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Double)
            Me.heightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BottomWidth() As Double
        Get
            Return Me.bottomWidthField
        End Get
        Set(ByVal value As Double)
            Me.bottomWidthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BottomFlangeHeight() As Double
        Get
            Return Me.bottomFlangeHeightField
        End Get
        Set(ByVal value As Double)
            Me.bottomFlangeHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property WebThickness() As String
        Get
            Return Me.webThicknessField
        End Get
        Set(ByVal value As String)
            Me.webThicknessField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DiaprhagmYPt() As String
        Get
            Return Me.DiaprhagmYPtField
        End Get
        Set(ByVal value As String)
            Me.DiaprhagmYPtField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LeftDiaprhagmXPt() As String
        Get
            Return Me.LeftDiaprhagmXPtField
        End Get
        Set(ByVal value As String)
            Me.LeftDiaprhagmXPtField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RightDiaprhagmXPt() As String
        Get
            Return Me.RightDiaprhagmXPtField
        End Get
        Set(ByVal value As String)
            Me.RightDiaprhagmXPtField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property InsertBarLocations() As String
        Get
            Return Me.InsertBarLocationsField
        End Get
        Set(ByVal value As String)
            Me.InsertBarLocationsField = value
        End Set
    End Property

End Class

''' <summary>
''' Deck-level defaults and the catalogues of barriers, separators, railings and sidewalks, read
''' from the root's &lt;DeckStandards&gt; element. The Default... strings are written as plain
''' elements; nothing in this class ties them to entries in the lists.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDeckStandards
    Inherits Object
    
    Private defaultTrafficBarrierField As String
    
    Private defaultMedianBarrierField As String
    
    Private defaultTrafficSeparatorField As String
    
    Private defaultPedBikeRailingField As String
    
    ''' <summary>
    ''' vGrooveField holds a single nested object. It is Nothing when no &lt;VGroove&gt; element is
    ''' present.
    ''' </summary>
    Private vGrooveField As SuperSectionSettingsDeckStandardsVGroove
    
    Private copingChamfer As SuperSectionSettingsDeckStandardsCopingChamfer
    
    ''' <summary>
    ''' TrafficBarriers, MedianBarriers and PedBikeRailings all use Barrier as their item type and
    ''' &lt;Barrier&gt; as their item name. Only the wrapper element tells the three lists apart.
    ''' </summary>
    Private trafficBarriersField() As Barrier
    
    Private medianBarriersField() As Barrier
    
    Private trafficSeparatorsField() As SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator
    
    Private pedBikeRailingsField() As Barrier
    
    ''' <summary>
    ''' Backing store for SideWalks. It is filled from &lt;SideWalk&gt; children of a
    ''' &lt;SideWalks&gt; wrapper.
    ''' </summary>
    Private sideWalksField() As SideWalk
    ''' <summary>
    ''' Written as &lt;DefaultSideWalk&gt;. Because the first property of this class uses it, that
    ''' element comes first among DeckStandards' children on write.
    ''' </summary>
    Private defaultSideWalkField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultSideWalk() As String
        Get
            Return Me.defaultSideWalkField
        End Get
        Set(ByVal value As String)
            Me.defaultSideWalkField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultTrafficBarrier() As String
        Get
            Return Me.defaultTrafficBarrierField
        End Get
        Set(ByVal value As String)
            Me.defaultTrafficBarrierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultMedianBarrier() As String
        Get
            Return Me.defaultMedianBarrierField
        End Get
        Set(ByVal value As String)
            Me.defaultMedianBarrierField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultTrafficSeparator() As String
        Get
            Return Me.defaultTrafficSeparatorField
        End Get
        Set(ByVal value As String)
            Me.defaultTrafficSeparatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultPedBikeRailing() As String
        Get
            Return Me.defaultPedBikeRailingField
        End Get
        Set(ByVal value As String)
            Me.defaultPedBikeRailingField = value
        End Set
    End Property
    
    ''' <summary>
    ''' VGroove is a single element, not an array, so a second &lt;VGroove&gt; in the file does not
    ''' produce a second object.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("VGroove", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property VGroove() As SuperSectionSettingsDeckStandardsVGroove
        Get
            Return Me.vGrooveField
        End Get
        Set(ByVal value As SuperSectionSettingsDeckStandardsVGroove)
            Me.vGrooveField = value
        End Set
    End Property
    
    ''' <summary>
    ''' TrafficBarriers produces a &lt;TrafficBarriers&gt; wrapper of &lt;Barrier&gt; items. Nothing
    ''' items are dropped on write because IsNullable is False.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Barrier", GetType(Barrier), IsNullable:=false)> _
    Public Property TrafficBarriers() As Barrier()
        Get
            Return Me.trafficBarriersField
        End Get
        Set(ByVal value As Barrier())
            Me.trafficBarriersField = value
        End Set
    End Property
    
    ''' <summary>
    ''' MedianBarriers has the same item name as TrafficBarriers, so moving a &lt;Barrier&gt;
    ''' element between the two wrappers moves it between the lists.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Barrier", GetType(Barrier), IsNullable:=false)> _
    Public Property MedianBarriers() As Barrier()
        Get
            Return Me.medianBarriersField
        End Get
        Set(ByVal value As Barrier())
            Me.medianBarriersField = value
        End Set
    End Property
    ''' <summary>
    ''' SideWalks is a &lt;SideWalks&gt; wrapper of &lt;SideWalk&gt; items. Each item is read as a
    ''' SideWalk with Label, CellName, Height and Width.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("SideWalk", GetType(SideWalk), IsNullable:=false)> _
    Public Property SideWalks() As SideWalk()
        Get
            Return Me.sideWalksField
        End Get
        Set(ByVal value As SideWalk())
            Me.sideWalksField = value
        End Set
    End Property
    ''' <summary>
    ''' TrafficSeparators has a &lt;TrafficSeparators&gt; wrapper whose children are named
    ''' Separator, not Barrier, and are read as separator objects with Label, Cell and Width.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Separator", GetType(SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property TrafficSeparators() As SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator()
        Get
            Return Me.trafficSeparatorsField
        End Get
        Set(ByVal value As SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator())
            Me.trafficSeparatorsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' PedBikeRailings has a &lt;PedBikeRailings&gt; wrapper of &lt;Barrier&gt; items. It uses the
    ''' same item type as the two barrier lists above.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Barrier", GetType(Barrier), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property PedBikeRailings() As Barrier()
        Get
            Return Me.pedBikeRailingsField
        End Get
        Set(ByVal value As Barrier())
            Me.pedBikeRailingsField = value
        End Set
    End Property
End Class


''' <summary>
''' Pairs a length with an angle as doubles. Both are written with invariant number formatting.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDeckStandardsCopingChamfer
    Inherits Object
    
    Private lengthField As Double
    
    Private angleField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Length() As Double
        Get
            Return Me.lengthField
        End Get
        Set(ByVal value As Double)
            Me.lengthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Angle() As Double
        Get
            Return Me.angleField
        End Get
        Set(ByVal value As Double)
            Me.angleField = value
        End Set
    End Property
End Class


''' <summary>
''' V-groove definition with a cell name and three doubles: offset, angle and depth. It is read from
''' the &lt;VGroove&gt; element of DeckStandards.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDeckStandardsVGroove
    Inherits Object
    
    Private cellNameField As String
    
    Private offsetField As Double
    
    Private angleField As Double
    
    Private depthField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CellName() As String
        Get
            Return Me.cellNameField
        End Get
        Set(ByVal value As String)
            Me.cellNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Offset() As Double
        Get
            Return Me.offsetField
        End Get
        Set(ByVal value As Double)
            Me.offsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Angle() As Double
        Get
            Return Me.angleField
        End Get
        Set(ByVal value As Double)
            Me.angleField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Depth() As Double
        Get
            Return Me.depthField
        End Get
        Set(ByVal value As Double)
            Me.depthField = value
        End Set
    End Property
End Class


''' <summary>
''' One traffic separator entry. Unlike the other catalogue types, its cell element is named
''' &lt;Cell&gt;, not &lt;CellName&gt;, so files must use that name for the value to load.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator
    Inherits Object
    
    Private labelField As String
    
    Private cellField As String
    
    Private widthField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Label() As String
        Get
            Return Me.labelField
        End Get
        Set(ByVal value As String)
            Me.labelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Cell() As String
        Get
            Return Me.cellField
        End Get
        Set(ByVal value As String)
            Me.cellField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property
End Class


''' <summary>
''' Railing profile with a label, cell name, width, coping offset, back height and two X/Y point
''' pairs. All the numbers are doubles.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDeckStandardsPedBikeRailingsRailing
    Inherits Object
    
    Private labelField As String
    
    Private cellNameField As String
    
    Private widthField As Double
    
    Private copingOffsetField As Double
    
    Private backHeightField As Double
    
    ''' <summary>
    ''' Front and rear points are stored as separate X and Y elements, so a file that leaves out one
    ''' coordinate leaves it at 0.
    ''' </summary>
    Private frontDimPointXField As Double
    
    Private frontDimPointYField As Double
    
    Private rearDimPointXField As Double
    
    Private rearDimPointYField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Label() As String
        Get
            Return Me.labelField
        End Get
        Set(ByVal value As String)
            Me.labelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CellName() As String
        Get
            Return Me.cellNameField
        End Get
        Set(ByVal value As String)
            Me.cellNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CopingOffset() As Double
        Get
            Return Me.copingOffsetField
        End Get
        Set(ByVal value As Double)
            Me.copingOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property BackHeight() As Double
        Get
            Return Me.backHeightField
        End Get
        Set(ByVal value As Double)
            Me.backHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property FrontDimPointX() As Double
        Get
            Return Me.frontDimPointXField
        End Get
        Set(ByVal value As Double)
            Me.frontDimPointXField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property FrontDimPointY() As Double
        Get
            Return Me.frontDimPointYField
        End Get
        Set(ByVal value As Double)
            Me.frontDimPointYField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RearDimPointX() As Double
        Get
            Return Me.rearDimPointXField
        End Get
        Set(ByVal value As Double)
            Me.rearDimPointXField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property RearDimPointY() As Double
        Get
            Return Me.rearDimPointYField
        End Get
        Set(ByVal value As Double)
            Me.rearDimPointYField = value
        End Set
    End Property
End Class


''' <summary>
''' Drawing options read from the root's &lt;DrawingOptions&gt; element: a list of named text scales
''' and a sheet width.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDrawingOptions
    Inherits Object
    
    Private textScalesField() As SuperSectionSettingsDrawingOptionsTextScalesScale
    
    Private sheetWidthField As Double
    
    ''' <summary>
    ''' TextScales is a &lt;TextScales&gt; wrapper of &lt;Scale&gt; items, each with a label and a
    ''' factor. It is Nothing when the wrapper is absent.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Scale", GetType(SuperSectionSettingsDrawingOptionsTextScalesScale), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property TextScales() As SuperSectionSettingsDrawingOptionsTextScalesScale()
        Get
            Return Me.textScalesField
        End Get
        Set(ByVal value As SuperSectionSettingsDrawingOptionsTextScalesScale())
            Me.textScalesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' SheetWidth has no XmlElement attribute but is still serialized, because XmlSerializer
    ''' includes public read/write properties by default. It is written as &lt;SheetWidth&gt;.
    ''' </summary>
    Public Property SheetWidth() As Double
        Get
            Return Me.sheetWidthField
        End Get
        Set(ByVal value As Double)
            Me.sheetWidthField = value
        End Set
    End Property
    
End Class


''' <summary>
''' A named text scale. ScaleFactor is a double written in invariant form, for example 48 or 0.5.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsDrawingOptionsTextScalesScale
    Inherits Object
    
    Private labelField As String
    
    Private scaleFactorField As Double
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Label() As String
        Get
            Return Me.labelField
        End Get
        Set(ByVal value As String)
            Me.labelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property ScaleFactor() As Double
        Get
            Return Me.scaleFactorField
        End Get
        Set(ByVal value As Double)
            Me.scaleFactorField = value
        End Set
    End Property
End Class


''' <summary>
''' Default bar choices and the bar catalogues for each steel category, read from the root's
''' &lt;ReinforcingStandards&gt; element. Every list except ContinuityBarQuantity is a wrapper
''' element of &lt;Bar&gt; items.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsReinforcingStandards
    Inherits Object
    
    Private defaultDistributionBarSizeField As String
    
    ''' <summary>
    ''' Kept as text, like each ContinuityBarQuantity entry, so the default and the list hold values
    ''' of the same type.
    ''' </summary>
    Private defaultContinuityBarQuantityField As String
    
    Private defaultMainSteelBarSizeField As String
    
    Private defaultTemperatureSteelBarSizeField As String
    
    Private distributionSteelListField() As Bar
    
    ''' <summary>
    ''' Filled from repeated &lt;ContinuityBarQuantity&gt; elements that sit directly under
    ''' ReinforcingStandards, not inside a wrapper; see the property further down.
    ''' </summary>
    Private continuityBarQuantityField() As SuperSectionSettingsReinforcingStandardsContinuityBarQuantity

    Private continuityBarListField() As Bar

    Private defaultContinuityBarSizeField As String

    ''' <summary>
    ''' DefaultContinuityBarSize is declared first, so it comes first among ReinforcingStandards'
    ''' children on write.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DefaultContinuityBarSize() As String
        Get
            Return Me.defaultContinuityBarSizeField
        End Get
        Set(ByVal value As String)
            Me.defaultContinuityBarSizeField = value
        End Set
    End Property
    ''' <summary>
    ''' The XML element is &lt;DefaultTemperatureBarSize&gt;, taken from this property name, while
    ''' the backing field says TemperatureSteel. Renaming the property changes the file format.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DefaultTemperatureBarSize() As String
        Get
            Return Me.defaultTemperatureSteelBarSizeField
        End Get
        Set(ByVal value As String)
            Me.defaultTemperatureSteelBarSizeField = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultDistributionBarSize() As String
        Get
            Return Me.defaultDistributionBarSizeField
        End Get
        Set(ByVal value As String)
            Me.defaultDistributionBarSizeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultContinuityBarQuantity() As String
        Get
            Return Me.defaultContinuityBarQuantityField
        End Get
        Set(ByVal value As String)
            Me.defaultContinuityBarQuantityField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DefaultMainSteelBarSize() As String
        Get
            Return Me.defaultMainSteelBarSizeField
        End Get
        Set(ByVal value As String)
            Me.defaultMainSteelBarSizeField = value
        End Set
    End Property

    ''' <summary>
    ''' DistributionSteelList is a &lt;DistributionSteelList&gt; wrapper holding &lt;Bar&gt; items.
    ''' Nothing entries are skipped on write.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Bar", GetType(Bar), IsNullable:=false)> _
    Public Property DistributionSteelList() As Bar()
        Get
            Return Me.distributionSteelListField
        End Get
        Set(ByVal value As Bar())
            Me.distributionSteelListField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on an array flattens it: each entry becomes its own &lt;ContinuityBarQuantity&gt;
    ''' element with no wrapper. Because IsNullable is True, a Nothing entry is written as an empty
    ''' element marked xsi:nil="true" rather than dropped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ContinuityBarQuantity", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> _
    Public Property ContinuityBarQuantity() As SuperSectionSettingsReinforcingStandardsContinuityBarQuantity()
        Get
            Return Me.continuityBarQuantityField
        End Get
        Set(ByVal value As SuperSectionSettingsReinforcingStandardsContinuityBarQuantity())
            Me.continuityBarQuantityField = value
        End Set
    End Property

    ''' <summary>
    ''' MainSteelList is backed by a field declared at the end of the class. Where a field is
    ''' declared makes no difference in VB.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Bar", GetType(Bar), IsNullable:=false)>  _
    Public Property MainSteelList() As Bar()
        Get
            Return Me.mainSteelListField
        End Get
        Set(ByVal value As Bar())
            Me.mainSteelListField = value
        End Set
    End Property
    ''' <summary>
    ''' ContinuitySteelList is backed by continuityBarListField. The XML element is
    ''' &lt;ContinuitySteelList&gt;.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Bar", GetType(Bar), IsNullable:=false)>  _
    Public Property ContinuitySteelList() As Bar()
        Get
            Return Me.continuityBarListField
        End Get
        Set(ByVal value As Bar())
            Me.continuityBarListField = value
        End Set
    End Property
    ''' <summary>
    ''' TemperatureSteelList is a &lt;TemperatureSteelList&gt; wrapper of &lt;Bar&gt; items. It is
    ''' Nothing when the wrapper is absent.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Bar", GetType(Bar), IsNullable:=false)>  _
    Public Property TemperatureSteelList() As Bar()
        Get
            Return Me.temperatureSteelListField
        End Get
        Set(ByVal value As Bar())
            Me.temperatureSteelListField = value
        End Set
    End Property
    
    Private mainSteelListField() As Bar
    Private temperatureSteelListField() As Bar
End Class

''' <summary>
''' Wraps a single text value so that each entry of the flattened ContinuityBarQuantity list can be
''' read and written as an object.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class SuperSectionSettingsReinforcingStandardsContinuityBarQuantity
    Inherits Object
    
    Private valueField As String
    
    ''' <summary>
    ''' XmlText maps the property to the element's text content instead of a child element. For
    ''' example, &lt;ContinuityBarQuantity&gt;4&lt;/ContinuityBarQuantity&gt; reads as Value = "4",
    ''' and an empty element reads as an empty string.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class
