Imports System.IO
Imports Bentley.Host
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Both versions of the workset add-in loaded by their task ids through ustation.exe's dispatch, in a workset and
''' template folders made for the tests (the workset-template branch, which ends the host's processes, is not run).
''' </summary>
Public Class WorksetTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder named with a GUID in "N" format (32 hex digits,
    ''' no hyphens), so a run never meets files left by another; Dispose deletes the whole tree.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "milafen-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Ends with "/", so the tests build file paths by plain concatenation such as dgns &amp;
    ''' "Roadway/PLANRD01.dgn".
    ''' </summary>
    Private ReadOnly dgns As String
    Private ReadOnly templates As String

    Public Sub New()
        dgns = Path.Combine(dir, "Proj1", "Dgn") & "/"
        ' Also ends with "/" for the same concatenation, and is defined as the folder for all
        ' three template variables in the host.
        templates = Path.Combine(dir, "templates") & "/"
        ' CreateDirectory makes missing parents too; these four folders are where the asserts
        ' later look for copied templates.
        For Each folder As String In {"Roadway", "Structures", "Structures/Eng_Data", "Geotechnical"}
            Directory.CreateDirectory(dgns & folder)
        Next
        Directory.CreateDirectory(templates)
        ' Each template gets short distinct contents, so ReadAllText in the asserts shows which
        ' source a copied file came from.
        File.WriteAllText(templates & "EmptyProject.itl", "item types")
        File.WriteAllText(templates & "GeotechDataSheetTemplate.xlsx", "geotech")
        File.WriteAllText(templates & "STR_StandardDataTables.xlsx", "tables")
        ' An edited library already in the workset is kept.
        File.WriteAllText(dgns & "Structures/Proj1.itl", "edited")
        ' The add-ins' assembly loaded, so that each add-in is found by its task id.
        Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MilaFen.dll"))
        ' Reset runs before the defines and again in Dispose, so each test's setup is run against
        ' a host reset at both ends.
        Ustation.Ustation.Reset()
        ' The three file new commands leave DRXSRD01.dgn, which has one model, as the last file
        ' made; PLANRD01.dgn gets a second model named Sheet.
        Ustation.Ustation.Run("define _USTN_WORKSETNAME Proj1", "define _USTN_WORKSETDGNS """ & dgns & """",
            "define PELTELIN_TemplateLibrary """ & templates & """",
            "define PELTELIN_DataTemplates_Geotechnical """ & templates & """",
            "define PELTELIN_DataTemplates_Structures_EngData """ & templates & """",
            "define _USTN_PRODUCT_FULLMARKETINGNAME Designer",
            "file new """ & dgns & "Roadway/PLANRD01.dgn""", "model create Sheet",
            "file new """ & dgns & "Roadway/NOTES001.dgn""", "file new """ & dgns & "Roadway/DRXSRD01.dgn""")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The host is reset before its folder is deleted.
        Ustation.Ustation.Reset()
        Directory.Delete(dir, True)
    End Sub

    <Theory>
    <InlineData("PELTELIN.OnFileOpen")>
    <InlineData("MilaFen")>
    Public Sub Run_CopiesTheMissingTemplatesIntoTheWorkset(taskId As String)
        ' Run returns the host's printed output, which the assert scans for the add-in's Run
        ' result.
        Dim output As String = Ustation.Ustation.Run("mdl load " & taskId)

        Assert.Contains(taskId & " Run returned 0", output)
        ' Roadway had no library, so it receives EmptyProject.itl under the workset's name Proj1.
        Assert.Equal("item types", File.ReadAllText(dgns & "Roadway/Proj1.itl"))
        Assert.Equal("edited", File.ReadAllText(dgns & "Structures/Proj1.itl"))
        ' Both data templates keep their own names in their target folders.
        Assert.Equal("geotech", File.ReadAllText(dgns & "Geotechnical/GeotechDataSheetTemplate.xlsx"))
        Assert.Equal("tables", File.ReadAllText(dgns & "Structures/Eng_Data/STR_StandardDataTables.xlsx"))
    End Sub

    <Theory>
    <InlineData("PELTELIN.OnFileOpen")>
    <InlineData("MilaFen")>
    Public Sub OpeningAFile_CleansTheClosingFileAndSetsTheOpenedFilesLevelFilterAndCaption(taskId As String)
        ' The filter switch is defined before the add-in loads.
        Ustation.Ustation.Run("define PELTELIN_LEVELFILTERS 1", "mdl load " & taskId)

        Dim output As String = Ustation.Ustation.Run("file open """ & dgns & "Roadway/PLANRD01.dgn""")

        ' Closing DRXSRD01.dgn (one model): fonts cleaned once, active cell cleared; then the opened file's filter.
        Assert.Equal(1, output.Split({vbLf}, StringSplitOptions.None).Count(Function(l) l = "> delete unused fonts"))
        Assert.Contains("> active cell clear", output)
        ' The expected filter pairs "Standards" with the lowercased letters of PLANRD01.
        Assert.Equal("Standards.planrd", ActiveSettings.LevelFilter)
        ' The caption joins the workset name, the file name, the model name "Default" and the
        ' product name defined in the constructor.
        Assert.Contains("[Caption] Workset: Proj1 - PLANRD01.dgn (Default) - Designer", output)
    End Sub

    <Fact>
    Public Sub OpeningAFile_WithLevelFiltersOff_ShowsAllLevels_AndAnUnknownPrefixShowsAllLevels()
        ' With filters off and a filter already active, opening a file puts the view back to all
        ' levels.
        Ustation.Ustation.Run("mdl load PELTELIN.OnFileOpen", "define PELTELIN_LEVELFILTERS 0", "active level filter Standards.x")
        Ustation.Ustation.Run("file open """ & dgns & "Roadway/PLANRD01.dgn""")
        Assert.Equal("all levels", ActiveSettings.LevelFilter)

        ' Filters are switched on and PLANRD01 is reopened so its filter is active before NOTES001
        ' opens.
        Ustation.Ustation.Run("define PELTELIN_LEVELFILTERS 1", "file open """ & dgns & "Roadway/PLANRD01.dgn""")
        Ustation.Ustation.Run("file open """ & dgns & "Roadway/NOTES001.dgn""")
        ' NOTES001's prefix has no filter, so the view falls back to all levels rather than
        ' keeping PLANRD01's.
        Assert.Equal("all levels", ActiveSettings.LevelFilter)
    End Sub
    <Fact>
    Public Sub ClosingACellLibrary_CleansItsFontsAndStartsTheTimedForm()
        ' A cell library with one model is made last, so it is the file being closed when PLANRD01
        ' opens.
        Ustation.Ustation.Run("define CIVIL_ORGANIZATION_STANDARDS /standards/", "file new """ & dgns & "cells.cel""", "model create Cell1",
            "mdl load PELTELIN.OnFileOpen")

        Dim output As String = Ustation.Ustation.Run("file open """ & dgns & "Roadway/PLANRD01.dgn""")

        Dim lines As String() = output.Split({vbLf}, StringSplitOptions.None)
        ' Two font cleanups are expected here, against the single one seen when DRXSRD01 closes.
        Assert.Equal(2, lines.Count(Function(l) l = "> delete unused fonts"))
        Assert.Contains("> file disassociateworkset", lines)
        ' The expected command is "%" followed by the standards folder defined above and
        ' mdlapps\TimedForm.exe.
        Assert.Contains("> %/standards/mdlapps\TimedForm.exe", lines)
    End Sub
End Class
