Imports System.Xml.Serialization

''' <summary>
''' Root element of a category file, with no XML namespace. Categories nest: each Category may hold
''' Template elements and further Category elements. An absent child element leaves its array
''' Nothing rather than empty. AnonymousType keeps these class names out of the XML.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class Category
    
    ''' <summary>
    ''' Each Template element found directly under this Category becomes one CategoryTemplate here,
    ''' kept in the order the elements appear in the file.
    ''' </summary>
    Private templateField() As CategoryTemplate
    
    ''' <summary>
    ''' Makes the type recursive: every nested Category element is read into another instance of
    ''' this class, which may again hold templates and categories, so the depth of the tree is set
    ''' only by the input file.
    ''' </summary>
    Private category1Field() As Category
    
    ''' <summary>
    ''' Filled from the name attribute only. The match is case-sensitive, so Name or NAME in the
    ''' file is ignored and leaves this Nothing.
    ''' </summary>
    Private nameField As String
    
    ''' <summary>
    ''' Unqualified form means the Template child is matched with no namespace, in line with the
    ''' root's empty namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Template", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Template() As CategoryTemplate()
        Get
            ' Returns the stored array itself rather than a copy, so replacing an entry in the
            ' returned array changes this Category's templates directly.
            Return Me.templateField
        End Get
        Set
            ' Keeps the caller's array reference. When the object is written back out, Nothing and
            ' an empty array both produce no Template elements.
            Me.templateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The XML element is named Category even though the property is Category1.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Category")>  _
    Public Property Category1() As Category()
        Get
            ' A leaf category returns Nothing here, so a For Each over Category1 throws
            ' NullReferenceException unless it is checked first. Code walking the tree has to
            ' recurse through this property with that guard at every level.
            Return Me.category1Field
        End Get
        Set
            ' Assignment replaces the whole list of child categories; nothing is merged with
            ' children already held.
            Me.category1Field = value
        End Set
    End Property
    
    ''' <summary>
    ''' Stored as read, not trimmed.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            ' An absent name attribute reads as Nothing, while name="" reads as an empty string,
            ' so the two cases stay distinguishable.
            Return Me.nameField
        End Get
        Set
            ' On writing, Nothing omits the attribute altogether, whereas an empty string writes
            ' name="".
            Me.nameField = value
        End Set
    End Property
End Class

''' <summary>
''' One template. Every attribute, numeric ones such as translationDX included, is kept as the text
''' read from the file. Nothing is parsed or range-checked here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplate
    
    ''' <summary>
    ''' Point names are trimmed by their setter, while dragPoint, Vertex names and constraint
    ''' parents are not. A file with name=" P1 " on both a Point and a Vertex therefore yields "P1"
    ''' and " P1 ", which plain string equality treats as different.
    ''' </summary>
    Private pointsField() As CategoryTemplatePointsPoint
    
    ''' <summary>
    ''' Components and Points are linked only through the point names that each component's vertices
    ''' hold as strings; no object references join them.
    ''' </summary>
    Private componentsField() As CategoryTemplateComponentsComponent
    
    ''' <summary>
    ''' A DisplayRule element placed directly under Template, outside a DisplayRules wrapper, is not
    ''' read into this array.
    ''' </summary>
    Private displayRulesField() As CategoryTemplateDisplayRulesDisplayRule
    
    Private nameField As String
    
    ''' <summary>
    ''' Kept exactly as read. Point names are stored trimmed, so a dragPoint of "P1 " does not equal
    ''' the stored point name "P1".
    ''' </summary>
    Private dragPointField As String
    
    Private descriptionField As String
    
    ''' <summary>
    ''' Kept as raw text, with no format or uniqueness check at this level.
    ''' </summary>
    Private oidField As String
    
    ''' <summary>
    ''' Together with translationDYField, holds the offset text unconverted. "1,5" and "1.5" are
    ''' both stored as written, and their meaning depends on whatever later converts them.
    ''' </summary>
    Private translationDXField As String
    
    Private translationDYField As String
    
    ''' <summary>
    ''' Keeping the date as a string lets it be written back in exactly the form it was read.
    ''' </summary>
    Private lastRevisedDateField As String
    
    Private lastRevisedByField As String
    
    Private revisedInIRDField As String
    
    Private propertiesLinkField As String
    
    ''' <summary>
    ''' Read from a Points wrapper element holding Point children. A missing wrapper leaves Points
    ''' as Nothing, while an empty wrapper gives an empty array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Point", GetType(CategoryTemplatePointsPoint), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Points() As CategoryTemplatePointsPoint()
        Get
            ' Callers get the same Point objects the template holds, so edits made through them
            ' change this template.
            Return Me.pointsField
        End Get
        Set
            ' When written out, Nothing drops the Points wrapper entirely and an empty array
            ' writes an empty Points element, matching the two cases on reading.
            Me.pointsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same wrapper rule: a Components element holding Component children.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Component", GetType(CategoryTemplateComponentsComponent), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property Components() As CategoryTemplateComponentsComponent()
        Get
            ' Returns the stored array by reference, as the Points getter does.
            Return Me.componentsField
        End Get
        Set
            Me.componentsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same wrapper rule: a DisplayRules element holding DisplayRule children.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("DisplayRule", GetType(CategoryTemplateDisplayRulesDisplayRule), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DisplayRules() As CategoryTemplateDisplayRulesDisplayRule()
        Get
            Return Me.displayRulesField
        End Get
        Set
            Me.displayRulesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Not trimmed, unlike point and component names.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            ' Returns the text unchanged, so a template named " S1" keeps its leading space and
            ' differs from "S1".
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Holds a point name as text. It is not checked against Points here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property dragPoint() As String
        Get
            Return Me.dragPointField
        End Get
        Set
            Me.dragPointField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property oid() As String
        Get
            Return Me.oidField
        End Get
        Set
            Me.oidField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept as text: "1.50" stays the string "1.50" until something converts it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property translationDX() As String
        Get
            ' Callers receive the exact text, such as "1.50", and convert it themselves. When the
            ' attribute is absent this returns Nothing, which Double.Parse rejects with an
            ' exception.
            Return Me.translationDXField
        End Get
        Set
            Me.translationDXField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Independent of translationDX: either attribute may be present while the other is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property translationDY() As String
        Get
            Return Me.translationDYField
        End Get
        Set
            Me.translationDYField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept as text; no date parsing happens here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastRevisedDate() As String
        Get
            ' Returns the stored text. An empty string is returned as is, not replaced by any
            ' default date.
            Return Me.lastRevisedDateField
        End Get
        Set
            Me.lastRevisedDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastRevisedBy() As String
        Get
            Return Me.lastRevisedByField
        End Get
        Set
            Me.lastRevisedByField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property revisedInIRD() As String
        Get
            Return Me.revisedInIRDField
        End Get
        Set
            Me.revisedInIRDField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Stored verbatim; no check is made on its content.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property propertiesLink() As String
        Get
            Return Me.propertiesLinkField
        End Get
        Set
            Me.propertiesLinkField = value
        End Set
    End Property
End Class

''' <summary>
''' One template point. Its Constraint elements sit directly under the Point element with no
''' wrapper, unlike the template's Points list.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplatePointsPoint
    
    ''' <summary>
    ''' Filled from Constraint elements directly under Point, in document order. A point with no
    ''' constraints has Nothing here, not an empty array.
    ''' </summary>
    Private constraintField() As CategoryTemplatePointsPointConstraint
    
    Private nameField As String
    
    Private featureNameField As String
    
    Private styleField As String
    
    Private includeInSubgradeField As String
    
    Private subgradeNameField As String
    
    ''' <summary>
    ''' x and y are not trimmed, so " 2.0 " keeps its spaces, unlike name, style and
    ''' styleConstraintName.
    ''' </summary>
    Private xField As String
    
    Private yField As String
    
    Private infinteWidthField As String
    
    Private placePointAtIntersectionField As String
    
    Private seekIntersectionField As String
    
    Private doNotConstructField As String
    
    Private isPartOfBackboneField As String
    
    ''' <summary>
    ''' The point's superType, superTransitionType and superNonLinearLength are separate from a
    ''' component's superTransitionType and useSuperNonLinearLength. The two classes hold their own
    ''' copies, with nothing linking them.
    ''' </summary>
    Private superTypeField As String
    
    Private superTransitionTypeField As String
    
    Private superNonLinearLengthField As String
    
    Private transitionXField As String
    
    Private transitionYField As String
    
    ''' <summary>
    ''' Binary serialization through the Serializable attribute records this lower-case field name,
    ''' while XML uses the upper-case property name, so the two formats spell this value
    ''' differently.
    ''' </summary>
    Private xByExternalControlField As String
    
    Private yByExternalControlField As String
    
    Private controlledByParametricField As String
    
    ''' <summary>
    ''' Only styleConstraintName is trimmed on assignment. styleConstraintMode and
    ''' styleConstraintRange keep any surrounding spaces, so the three may differ in padding.
    ''' </summary>
    Private styleConstraintNameField As String
    
    Private styleConstraintModeField As String
    
    Private styleConstraintRangeField As String
    
    <System.Xml.Serialization.XmlElementAttribute("Constraint", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Constraint() As CategoryTemplatePointsPointConstraint()
        Get
            ' Returns the stored array by reference, unsorted and unindexed, in file order.
            Return Me.constraintField
        End Get
        Set
            Me.constraintField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The setter trims, so " P1 " is stored as "P1". VB Trim turns Nothing into "", so assigning
    ''' Nothing reads back as "". The serializer calls the setter only for attributes that are
    ''' present, so an absent name stays Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            ' VB Trim strips only space characters, so a tab at either end of a name assigned in
            ' code survives. The class carries DebuggerStepThrough, so stepping into this setter
            ' in a debugger passes over it.
            Me.nameField = Trim(value)
        End Set
    End Property
    
    ''' <summary>
    ''' Not trimmed, unlike name; surrounding spaces are kept.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property featureName() As String
        Get
            Return Me.featureNameField
        End Get
        Set
            ' Assigns the text as given, so featureName="  F1 " is kept with all its spaces.
            Me.featureNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Trimmed by the same rule as name.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property style() As String
        Get
            Return Me.styleField
        End Get
        Set
            ' Example: style="  S2 " is stored as "S2", and an empty attribute style="" is stored
            ' as "".
            Me.styleField = Trim(value)
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property includeInSubgrade() As String
        Get
            Return Me.includeInSubgradeField
        End Get
        Set
            ' Kept as text, so "true", "True" and "1" remain distinct strings; nothing here maps
            ' them to a Boolean.
            Me.includeInSubgradeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property subgradeName() As String
        Get
            Return Me.subgradeNameField
        End Get
        Set
            Me.subgradeNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' x and y are kept as text, with no numeric check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property x() As String
        Get
            Return Me.xField
        End Get
        Set
            ' No conversion happens, so "abc" is stored as readily as "1.25". Any error surfaces
            ' only where the text is later converted.
            Me.xField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property y() As String
        Get
            Return Me.yField
        End Get
        Set
            Me.yField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The XML attribute is spelled exactly like the property: infinteWidth.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property infinteWidth() As String
        Get
            Return Me.infinteWidthField
        End Get
        Set
            Me.infinteWidthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property placePointAtIntersection() As String
        Get
            Return Me.placePointAtIntersectionField
        End Get
        Set
            Me.placePointAtIntersectionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property seekIntersection() As String
        Get
            Return Me.seekIntersectionField
        End Get
        Set
            Me.seekIntersectionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property doNotConstruct() As String
        Get
            Return Me.doNotConstructField
        End Get
        Set
            ' An absent attribute leaves Nothing, which is distinct from "false". The same holds
            ' for every other string attribute of this class.
            Me.doNotConstructField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property isPartOfBackbone() As String
        Get
            Return Me.isPartOfBackboneField
        End Get
        Set
            Me.isPartOfBackboneField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superType() As String
        Get
            Return Me.superTypeField
        End Get
        Set
            Me.superTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superTransitionType() As String
        Get
            Return Me.superTransitionTypeField
        End Get
        Set
            Me.superTransitionTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superNonLinearLength() As String
        Get
            Return Me.superNonLinearLengthField
        End Get
        Set
            Me.superNonLinearLengthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property transitionX() As String
        Get
            Return Me.transitionXField
        End Get
        Set
            Me.transitionXField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property transitionY() As String
        Get
            Return Me.transitionYField
        End Get
        Set
            Me.transitionYField = value
        End Set
    End Property
    
    ''' <summary>
    ''' With no explicit name, the attribute name comes from the property. The file must therefore
    ''' use XByExternalControl with a capital X, and likewise YByExternalControl and
    ''' ControlledByParametric below, even though the backing field names start lower case.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property XByExternalControl() As String
        Get
            ' Returns the value read from the XByExternalControl attribute. A file using
            ' xByExternalControl leaves this Nothing without any error, because the serializer
            ' ignores unknown attributes by default.
            Return Me.xByExternalControlField
        End Get
        Set
            Me.xByExternalControlField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property YByExternalControl() As String
        Get
            Return Me.yByExternalControlField
        End Get
        Set
            Me.yByExternalControlField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ControlledByParametric() As String
        Get
            Return Me.controlledByParametricField
        End Get
        Set
            Me.controlledByParametricField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Trimmed by the same rule as name and style.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property styleConstraintName() As String
        Get
            Return Me.styleConstraintNameField
        End Get
        Set
            ' Example: styleConstraintName=" C1 " is stored as "C1".
            Me.styleConstraintNameField = Trim(value)
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property styleConstraintMode() As String
        Get
            Return Me.styleConstraintModeField
        End Get
        Set
            ' Stored untrimmed, so " M " here stays " M ".
            Me.styleConstraintModeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property styleConstraintRange() As String
        Get
            Return Me.styleConstraintRangeField
        End Get
        Set
            Me.styleConstraintRangeField = value
        End Set
    End Property
End Class

''' <summary>
''' One constraint on a point. All values, including value and equation, are stored as text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplatePointsPointConstraint
    
    ''' <summary>
    ''' Raw text. Nothing here restricts it to a fixed set of values or decides which of the other
    ''' attributes it needs.
    ''' </summary>
    Private typeField As String
    
    Private valueField As String
    
    Private parentField As String
    
    Private parametricLabelField As String
    
    Private equationField As String
    
    ''' <summary>
    ''' A second point reference alongside parent, also stored untrimmed.
    ''' </summary>
    Private parent2Field As String
    
    Private surfaceField As String
    
    Private surfaceProjectionDirectionField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            ' Inside the Set block, value means the setter's argument, which shadows the property
            ' of the same name. This line therefore stores the incoming text and does not call the
            ' property again.
            Me.valueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Refers to another point by name. Not trimmed, unlike the point's own name.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property parent() As String
        Get
            Return Me.parentField
        End Get
        Set
            ' Stored as read, so a parent of "P1 " will not equal a trimmed point name "P1".
            Me.parentField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property parametricLabel() As String
        Get
            Return Me.parametricLabelField
        End Get
        Set
            Me.parametricLabelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property equation() As String
        Get
            ' Returns the raw text; nothing here parses or evaluates it.
            Return Me.equationField
        End Get
        Set
            Me.equationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property parent2() As String
        Get
            Return Me.parent2Field
        End Get
        Set
            Me.parent2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property surface() As String
        Get
            Return Me.surfaceField
        End Get
        Set
            ' Stored as read, with no check against any list of surfaces.
            Me.surfaceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property surfaceProjectionDirection() As String
        Get
            Return Me.surfaceProjectionDirectionField
        End Get
        Set
            Me.surfaceProjectionDirectionField = value
        End Set
    End Property
End Class

''' <summary>
''' One component. Vertex and EndConditionTarget elements sit directly under Component. Stripping
''' points come inside TopStrippingPoints and BottomStrippingPoints wrappers, holding TopPoint and
''' BottomPoint children.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplateComponentsComponent
    
    ''' <summary>
    ''' Array order follows the order of the Vertex elements in the file.
    ''' </summary>
    Private vertexField() As CategoryTemplateComponentsComponentVertex
    
    ''' <summary>
    ''' Top and bottom stripping points live in separate arrays, with separate wrapper and item
    ''' names. A TopPoint placed inside BottomStrippingPoints is not read into either array.
    ''' </summary>
    Private topStrippingPointsField() As CategoryTemplateComponentsComponentTopStrippingPointsTopPoint
    
    Private bottomStrippingPointsField() As CategoryTemplateComponentsComponentBottomStrippingPointsBottomPoint
    
    ''' <summary>
    ''' Filled from EndConditionTarget elements directly under Component, in file order, with no
    ''' wrapper.
    ''' </summary>
    Private endConditionTargetField() As CategoryTemplateComponentsComponentEndConditionTarget
    
    Private curveSetControlField() As ComponentsComponentCurveSetControl
    
    Private nameField As String
    
    Private nameOverrideField As String
    
    Private descriptionField As String
    
    ''' <summary>
    ''' Holds the trimmed material text, or "" when Nothing was assigned in code.
    ''' </summary>
    Private materialField As String
    
    Private isClosedField As String
    
    Private excludeFromTriangulationField As String
    
    Private typeField As String
    
    ''' <summary>
    ''' Names another component as raw text. Component names are trimmed but this is not, so a value
    ''' of "C1 " does not equal a stored name "C1".
    ''' </summary>
    Private parentComponentField As String
    
    Private superTransitionTypeField As String
    
    Private useSuperNonLinearLengthField As String
    
    Private superIsAuxiliaryField As String
    
    Private displayExpressionField As String
    
    ''' <summary>
    ''' The depth values and their label counterparts are four independent strings. Nothing here
    ''' requires one to be set when another is, or checks that they agree.
    ''' </summary>
    Private strippingComponentDepthField As String
    
    Private strippingSurfaceDepthField As String
    
    Private strippingComponentDepthLabelField As String
    
    Private strippingSurfaceDepthLabelField As String
    
    Private strippingTopOptionField As String
    
    Private strippingBottomOptionField As String
    
    Private strippingTypeRemovalField As String
    
    Private strippingSurfaceField As String
    
    Private alternateSurfaceField As String
    
    ''' <summary>
    ''' Each of these super values is stored as read; none is converted or validated here.
    ''' </summary>
    Private superPointField As String
    
    Private superPivotField As String
    
    Private superInitialSlopeField As String
    
    Private superPointOffsetField As String
    
    Private superTurnTypeField As String
    
    <System.Xml.Serialization.XmlElementAttribute("Vertex", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Vertex() As CategoryTemplateComponentsComponentVertex()
        Get
            ' Returns the vertex array by reference, in file order.
            Return Me.vertexField
        End Get
        Set
            Me.vertexField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("EndConditionTarget", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property EndConditionTarget() As CategoryTemplateComponentsComponentEndConditionTarget()
        Get
            Return Me.endConditionTargetField
        End Get
        Set
            Me.endConditionTargetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("TopPoint", GetType(CategoryTemplateComponentsComponentTopStrippingPointsTopPoint), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property TopStrippingPoints() As CategoryTemplateComponentsComponentTopStrippingPointsTopPoint()
        Get
            ' Nothing means the TopStrippingPoints wrapper was absent, while an empty wrapper
            ' gives an empty array, as with the template's Points.
            Return Me.topStrippingPointsField
        End Get
        Set
            Me.topStrippingPointsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("BottomPoint", GetType(CategoryTemplateComponentsComponentBottomStrippingPointsBottomPoint), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property BottomStrippingPoints() As CategoryTemplateComponentsComponentBottomStrippingPointsBottomPoint()
        Get
            Return Me.bottomStrippingPointsField
        End Get
        Set
            Me.bottomStrippingPointsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Trimmed; assigning Nothing stores "".
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            ' Trim runs on every assignment, including ones made from code after loading, so " C1"
            ' becomes "C1" whichever way it arrives.
            Me.nameField = Trim(value)
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property nameOverride() As String
        Get
            Return Me.nameOverrideField
        End Get
        Set
            ' Stored untrimmed and apart from name; nothing here chooses between name and
            ' nameOverride.
            Me.nameOverrideField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Read from the "material" attribute and trimmed like name.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property material() As String
        Get
            Return Me.materialField
        End Get
        Set
            ' Example: material=" M1 " is stored as "M1". VB Trim removes spaces but not tabs.
            Me.materialField = Trim(value)
        End Set
    End Property
    
    ''' <summary>
    ''' Kept as text. An absent attribute stays Nothing, which is distinct from "false".
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property isClosed() As String
        Get
            Return Me.isClosedField
        End Get
        Set
            ' Stored as given, so "False", "false" and "0" remain different strings.
            Me.isClosedField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property excludeFromTriangulation() As String
        Get
            Return Me.excludeFromTriangulationField
        End Get
        Set
            Me.excludeFromTriangulationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property parentComponent() As String
        Get
            Return Me.parentComponentField
        End Get
        Set
            ' Assignment keeps outer spaces, unlike the trimming name setter of this class.
            Me.parentComponentField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superTransitionType() As String
        Get
            Return Me.superTransitionTypeField
        End Get
        Set
            Me.superTransitionTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property useSuperNonLinearLength() As String
        Get
            Return Me.useSuperNonLinearLengthField
        End Get
        Set
            Me.useSuperNonLinearLengthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superIsAuxiliary() As String
        Get
            Return Me.superIsAuxiliaryField
        End Get
        Set
            Me.superIsAuxiliaryField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property displayExpression() As String
        Get
            Return Me.displayExpressionField
        End Get
        Set
            ' The expression text is stored and returned unevaluated.
            Me.displayExpressionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingComponentDepth() As String
        Get
            Return Me.strippingComponentDepthField
        End Get
        Set
            Me.strippingComponentDepthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingSurfaceDepth() As String
        Get
            Return Me.strippingSurfaceDepthField
        End Get
        Set
            Me.strippingSurfaceDepthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingComponentDepthLabel() As String
        Get
            Return Me.strippingComponentDepthLabelField
        End Get
        Set
            Me.strippingComponentDepthLabelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingSurfaceDepthLabel() As String
        Get
            Return Me.strippingSurfaceDepthLabelField
        End Get
        Set
            Me.strippingSurfaceDepthLabelField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingTopOption() As String
        Get
            Return Me.strippingTopOptionField
        End Get
        Set
            Me.strippingTopOptionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingBottomOption() As String
        Get
            Return Me.strippingBottomOptionField
        End Get
        Set
            Me.strippingBottomOptionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingTypeRemoval() As String
        Get
            Return Me.strippingTypeRemovalField
        End Get
        Set
            Me.strippingTypeRemovalField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property strippingSurface() As String
        Get
            Return Me.strippingSurfaceField
        End Get
        Set
            Me.strippingSurfaceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property alternateSurface() As String
        Get
            Return Me.alternateSurfaceField
        End Get
        Set
            Me.alternateSurfaceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superPoint() As String
        Get
            Return Me.superPointField
        End Get
        Set
            Me.superPointField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superPivot() As String
        Get
            Return Me.superPivotField
        End Get
        Set
            Me.superPivotField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superInitialSlope() As String
        Get
            Return Me.superInitialSlopeField
        End Get
        Set
            Me.superInitialSlopeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superPointOffset() As String
        Get
            Return Me.superPointOffsetField
        End Get
        Set
            Me.superPointOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property superTurnType() As String
        Get
            Return Me.superTurnTypeField
        End Get
        Set
            Me.superTurnTypeField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds only an id attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class ComponentsComponentCurveSetControl
    
    ''' <summary>
    ''' The only attribute of this class, kept as raw text.
    ''' </summary>
    Private idField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set
            ' Stored as read, with no trimming or format check.
            Me.idField = value
        End Set
    End Property
End Class

''' <summary>
''' Refers to a point by name. Unlike the point's own name, this one is not trimmed.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplateComponentsComponentVertex
    
    ''' <summary>
    ''' Holds the point name exactly as read, so a vertex name " P1" and a point name trimmed to
    ''' "P1" are different strings.
    ''' </summary>
    Private nameField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            ' Stores value as is, so Nothing stays Nothing here, unlike the trimming setters,
            ' which turn Nothing into "".
            Me.nameField = value
        End Set
    End Property
End Class

''' <summary>
''' An end condition target. Only targetName is trimmed; targetParentName and the offsets and bench
''' values are stored as read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplateComponentsComponentEndConditionTarget
    
    ''' <summary>
    ''' The one trimmed attribute of this class: its setter turns Nothing into "" and " T1 " into
    ''' "T1".
    ''' </summary>
    Private targetNameField As String
    
    ''' <summary>
    ''' horzOffset and vertOffset stay text, so "0.5" and ".5" are kept as written and compare
    ''' unequal as strings.
    ''' </summary>
    Private horzOffsetField As String
    
    Private vertOffsetField As String
    
    ''' <summary>
    ''' maximumBenchSteps is text, so a value such as "3.0" or "three" is accepted here without
    ''' error.
    ''' </summary>
    Private maximumBenchStepsField As String
    
    Private benchDatumField As String
    
    Private benchStepField As String
    
    Private slopeRoundingLengthField As String
    
    ''' <summary>
    ''' Priority is a string, so ordering targets by it as text would put "10" before "9". Numeric
    ''' order requires converting it first.
    ''' </summary>
    Private priorityField As String
    
    Private targetTypeField As String
    
    Private useBenchingField As String
    
    Private useDatumField As String
    
    Private targetParentNameField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetName() As String
        Get
            Return Me.targetNameField
        End Get
        Set
            ' Same Trim rule as the point and component name setters: only spaces are removed.
            Me.targetNameField = Trim(value)
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property horzOffset() As String
        Get
            Return Me.horzOffsetField
        End Get
        Set
            Me.horzOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property vertOffset() As String
        Get
            Return Me.vertOffsetField
        End Get
        Set
            Me.vertOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property maximumBenchSteps() As String
        Get
            Return Me.maximumBenchStepsField
        End Get
        Set
            Me.maximumBenchStepsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property benchDatum() As String
        Get
            Return Me.benchDatumField
        End Get
        Set
            Me.benchDatumField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property benchStep() As String
        Get
            Return Me.benchStepField
        End Get
        Set
            Me.benchStepField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property slopeRoundingLength() As String
        Get
            Return Me.slopeRoundingLengthField
        End Get
        Set
            Me.slopeRoundingLengthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property priority() As String
        Get
            Return Me.priorityField
        End Get
        Set
            Me.priorityField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetType() As String
        Get
            Return Me.targetTypeField
        End Get
        Set
            Me.targetTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property useBenching() As String
        Get
            Return Me.useBenchingField
        End Get
        Set
            ' Stored as text. An absent useBenching leaves Nothing, which is distinct from
            ' "false".
            Me.useBenchingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property useDatum() As String
        Get
            Return Me.useDatumField
        End Get
        Set
            Me.useDatumField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetParentName() As String
        Get
            Return Me.targetParentNameField
        End Get
        Set
            ' Stored untrimmed, unlike targetName, so the two may differ in padding for the same
            ' referenced name.
            Me.targetParentNameField = value
        End Set
    End Property
End Class
