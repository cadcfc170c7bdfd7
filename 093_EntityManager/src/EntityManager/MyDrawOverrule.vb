Namespace EntityManager
''' <summary>
''' Draws a filled rectangle over the bounds of each block reference whose name contains the search
''' text. Only the shared instance is used.
''' </summary>
Public Class MyDrawOverrule
    Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule

    ' The text to search for.
    Dim mTxt As String

    ' The color of the frames.
    Dim mColor As Short = 3
    ''' <summary>
    ''' Values outside 0 to 127 are ignored and the previous colour is kept. The default is 3.
    ''' </summary>
    Private Property HighlightColor() As Short
        Get
            Return mColor
        End Get
        Set(ByVal value As Short)
            If value >= 0 AndAlso _
                    value <= 127 Then mColor = value
        End Set
    End Property

    ' This property allows you to change the 
    ' search text.
    Private Property SearchText() As String
        Get
            Return mTxt
        End Get
        Set(ByVal value As String)
            ' FindText stores the text in upper case, and IsApplicable upper-cases block names, so
            ' matching ignores case.
            mTxt = value
        End Set
    End Property

    ' This flag ensures we only add our Overrule 
    ' once.
    Dim mRegistered As Boolean = False

    ' Singleton pattern (created here for 'lazy' initialization)
    '
    Shared mSingleton As MyDrawOverrule
    ''' <summary>
    ''' The instance is created on first use, and every command shares its text, colour and
    ''' registration state.
    ''' </summary>
    Public Shared ReadOnly Property GetInstance() As MyDrawOverrule
        Get
            If mSingleton Is Nothing Then
                mSingleton = New MyDrawOverrule()
            End If
            Return mSingleton
        End Get
    End Property
    ' Save the current overruling state here.
    '
    Shared mOldOverruleValue As Boolean

    Private Sub InitOverrule()
        ' Add our overrule.
        If Not mRegistered Then
            ' The custom filter makes IsApplicable decide per block. The prior Overruling value is
            ' saved only on first registration, so ResetBlocks can restore it.
            AddOverrule(GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)), Me, False)
            SetCustomFilter()
            mOldOverruleValue = Overruling
            mRegistered = True
        End If
        ' Set overruling to True.
        Overruling = True
    End Sub

    ' Constructor sets mRegistered to False.
    Private Sub New()
        mRegistered = False
    End Sub

    Public Sub SetColor()
        ' Change color here.
        Dim getColor As New Autodesk.AutoCAD.EditorInput.PromptIntegerOptions _
              ("" & vbLf & "Enter block finder color index: ")
        ' The prompt limits match the setter's range, so an accepted value is never silently
        ' dropped.
        getColor.DefaultValue = CInt(HighlightColor)
        getColor.LowerLimit = 0
        getColor.UpperLimit = 127
        getColor.UseDefaultValue = True

        Dim colorResult As Autodesk.AutoCAD.EditorInput.PromptIntegerResult = _
                ed.GetInteger(getColor)

        ' On cancel or other status the colour stays. A regen runs only on change, to redraw
        ' existing highlights.
        If colorResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ' Make sure something actually changed.
            If HighlightColor <> colorResult.Value Then
                HighlightColor = CType(colorResult.Value, Short)
                ed.Regen()
            End If
        End If
    End Sub


    ' Use this function to search for text.
    Public Sub FindText()
        ed_WriteMessage("Current block search text is """ & _
                        SearchText & """.")

        ' Enter new search text - may be blank.
        Dim getText As New Autodesk.AutoCAD.EditorInput.PromptStringOptions("" & vbLf & "Enter new block search text: ")
        Dim textResult As Autodesk.AutoCAD.EditorInput.PromptResult = ed.GetString(getText)

        If textResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then

            ' Blank, turn off the overrule.
            If textResult.StringResult = "" Then
                SearchText = ""
                ' Blank input removes the overrule and restores the saved Overruling state.
                ResetBlocks()
            Else
                ' Not blank, set the search text to a new value.
                SearchText = textResult.StringResult.ToUpper()

                ' Now turn on graphics updating for blocks.
                InitOverrule()

                ' Regen the drawing to show the highlighting.
                ed.Regen()
            End If

        End If
    End Sub

    ' This command resets any blocks we changed to the 
    ' original parameters.
    Public Sub ResetBlocks()
        ' Removal and regen run only while registered, so repeated resets are harmless.
        If mRegistered Then
            Overruling = mOldOverruleValue
            RemoveOverrule(GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)), Me)
            mRegistered = False
            ed.Regen()
        End If
    End Sub

    Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, _
                 ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

        ' Our WorldDraw will get called because we added
        ' a DrawableOverrule for Block references.
        Dim br As Autodesk.AutoCAD.DatabaseServices.BlockReference = TryCast(drawable, Autodesk.AutoCAD.DatabaseServices.BlockReference)

        If br IsNot Nothing AndAlso br.Bounds.HasValue Then

            ' Show the extents of the block if it meets our 
            ' search criteria.
            Dim ext3d As Autodesk.AutoCAD.DatabaseServices.Extents3d = br.Bounds.Value
            Dim max As Autodesk.AutoCAD.Geometry.Point3d = ext3d.MaxPoint
            Dim min As Autodesk.AutoCAD.Geometry.Point3d = ext3d.MinPoint
            Dim ptList As New Autodesk.AutoCAD.Geometry.Point3dCollection()

            ' The corners use min.Z only, so the rectangle lies flat at the lowest Z of the
            ' bounds.
            ptList.Add(New Autodesk.AutoCAD.Geometry.Point3d( _
                       min.X, min.Y, min.Z))
            ptList.Add(New Autodesk.AutoCAD.Geometry.Point3d( _
                       min.X, max.Y, min.Z))
            ptList.Add(New Autodesk.AutoCAD.Geometry.Point3d( _
                       max.X, max.Y, min.Z))
            ptList.Add(New Autodesk.AutoCAD.Geometry.Point3d( _
                       max.X, min.Y, min.Z))

            ' Fill and colour are restored after the polygon so the block's own geometry keeps its
            ' traits.
            Dim oldFill As Autodesk.AutoCAD.GraphicsInterface.FillType = _
                wd.SubEntityTraits.FillType
            wd.SubEntityTraits.FillType = _
                Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways

            Dim oldColor As Short = wd.SubEntityTraits.Color
            wd.SubEntityTraits.Color = HighlightColor
            wd.Geometry.Polygon(ptList)

            wd.SubEntityTraits.FillType = oldFill
            wd.SubEntityTraits.Color = oldColor

        End If
        ' The block itself is still drawn by the base call, after the rectangle.
        Return MyBase.WorldDraw(drawable, wd)
    End Function


    ' IsApplicable lets you decide if this Overrule gets applied to any
    ' individual object.  This call always happens before any attempt
    ' to override any of the virtual on that object.
    Public Overrides Function IsApplicable(ByVal overruledSubject As Autodesk.AutoCAD.Runtime.RXObject) As Boolean

        ' Check the block name.
        Dim br As Autodesk.AutoCAD.DatabaseServices.BlockReference = TryCast(overruledSubject, Autodesk.AutoCAD.DatabaseServices.BlockReference)

        ' Empty search text leaves every block unaffected.
        If br IsNot Nothing AndAlso SearchText <> "" Then
            Return br.Name.ToUpper().Contains(SearchText)
        End If
        Return False
    End Function
End Class
End Namespace
