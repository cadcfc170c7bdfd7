Imports System.IO
Imports System.Windows.Forms
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The converter loaded through ustation.exe's "mdl load" (its Run reads QuaroLia.dll.config, loads the shipped rules
''' workbook and shows the main form modally); each test works the form from its own message loop through the form's
''' menu and button handlers, with file dialogs and message boxes answered, then closes it.
''' </summary>
Public Class ConverterTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "quarolia-" & Guid.NewGuid().ToString("N"))

    Private Shared ReadOnly Property AddIn As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.dll")
        End Get
    End Property

    Private ReadOnly Property Sample As String
        Get
            Return Path.Combine(dir, "Sample.itl")
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", "Sample.itl"), Sample)
        Ustation.Ustation.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ustation.Ustation.Reset()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Loads the add-in; the action runs on its main form, which is closed after it (answering No to a save prompt).</summary>
    Private Function Load(ByVal action As Action(Of Form), ByVal files As Func(Of FileDialog, String), ByVal messages As List(Of String)) As String
        Using driver As New ModalDriver()
            driver.OnFileDialog(files).OnMessageBox(Function(text) DialogResult.No)
            driver.On(Of Form)(Sub(f)
                                   If f.Name <> "formMain" Then Exit Sub
                                   f.BeginInvoke(New Action(Sub()
                                                                Try
                                                                    action(f)
                                                                Finally
                                                                    f.Close()
                                                                End Try
                                                            End Sub))
                               End Sub)
            Dim output As String = Ustation.Ustation.Run("mdl load """ & AddIn & """")
            If messages IsNot Nothing Then messages.AddRange(driver.Messages)
            Return output
        End Using
    End Function

    Private Shared Sub Click(ByVal form As Form, ByVal handler As String)
        ModalDriver.Call(form, handler, form, EventArgs.Empty)
    End Sub

    ''' <summary>A list view of the form by its name (the form's WithEvents controls are properties).</summary>
    Private Shared Function List(ByVal form As Form, ByVal name As String) As ListView
        Return DirectCast(form.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(form), ListView)
    End Function

    <Fact>
    Public Sub Open_ConvertsTheTemplateLibraryByTheRules_AndSaveWritesTheNewFile()
        Dim changes As New List(Of String())
        Dim output As String = Load(Sub(f)
                                        Click(f, "OpenToolStripMenuItem_Click")
                                        For Each item As ListViewItem In List(f, "ListViewChangeList").Items
                                            changes.Add(item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
                                        Next
                                        Click(f, "SaveToolStripMenuItem_Click")
                                    End Sub, Function(d) Sample, Nothing)

        Assert.Contains(changes, Function(c) c(0) = "CL" AndAlso c(1) = "Centerline" AndAlso c(2) = "Linear\Centerline")
        Assert.Contains(changes, Function(c) c(0) = "LT_EOP" AndAlso c(2) = "Linear\EOP")
        Assert.Contains(changes, Function(c) c(0) = "RT_CURB" AndAlso c(2) = "Linear\Curb")
        Dim saved As String = File.ReadAllText(Path.Combine(dir, "Sample-New.itl"))
        Assert.Contains("style=""Linear\Centerline""", saved)
        Assert.Contains("style=""Linear\Curb""", saved)
        Assert.Contains("Converter Complete.", output)
    End Sub

    <Fact>
    Public Sub ExportExceptions_WritesTheExceptionListsToATextFile()
        Dim exported As String = Path.Combine(dir, "exceptions.txt")
        Load(Sub(f)
                 Click(f, "OpenToolStripMenuItem_Click")
                 Click(f, "ToolStripMenuItemExportExceptions_Click")
             End Sub, Function(d) If(TypeOf d Is OpenFileDialog, Sample, exported), Nothing)

        Dim text As String = File.ReadAllText(exported)
        Assert.Contains("START LIST OF EXCEPTIONS FOR - ListViewPointExceptions", text)
        Assert.Contains("LT_DITCH", text)
    End Sub

    <Fact>
    Public Sub Start_WithoutTheRulesWorkbookReportsItAndShowsNoForm()
        File.Move(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.Rules.xlsx"), Path.Combine(dir, "rules.xlsx"))
        Try
            Dim shown As Boolean = False
            Dim output As String = Load(Sub(f) shown = True, Function(d) Nothing, Nothing)
            Assert.Contains("Conversion rules file not found", output)
            Assert.False(shown)
        Finally
            File.Move(Path.Combine(dir, "rules.xlsx"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuaroLia.Rules.xlsx"))
        End Try
    End Sub
End Class
