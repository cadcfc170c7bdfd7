' Holds shared helpers for the MLine form: reading the drawing's layers, making a preview
' thumbnail for a linetype, and converting feet-and-inch text to decimal feet. GenLineTypeImage
' adds a temporary line to model space in one transaction. It then either reuses a PNG already on
' disk or plots a window around that line to a PNG file and crops it. Every path that gets past
' line creation erases the temporary line again. This holds on success, on a cached hit and on a
' plot failure.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Runtime
Public Class classUtiles
    ''' <summary>
    ''' Opens every layer record read-only under a document lock and copies its name, color text and
    ''' lineweight. The result is sorted by name.
    ''' </summary>
    Public Shared Function GetAllLayers() As List(Of classLayer)
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim layers As New List(Of classLayer)


        ' Lock the document
        Using lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument()
            ' Start a transaction in the database
            Using tr As Transaction = db.TransactionManager.StartTransaction()

                ' Open the LayerTable for read
                Dim layerTable As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

                For Each Id As ObjectId In layerTable
                    Using layerTableRecord As LayerTableRecord = CType(tr.GetObject(Id,
                                                OpenMode.ForRead, False), LayerTableRecord)
                        Dim tmpLayer As New classLayer
                        tmpLayer.Name = layerTableRecord.Name
                        tmpLayer.Color = layerTableRecord.Color.ToString
                        tmpLayer.LineType = Nothing
                        tmpLayer.Lineweight = layerTableRecord.LineWeight

                        layers.Add(tmpLayer)

                    End Using
                Next

                tr.Commit()

            End Using
        End Using

        ' Ordinal-free LINQ sort on Name, so the list order does not follow the drawing's layer
        ' table order.
        layers = layers.OrderBy(Function(x) x.Name).ToList

        Return layers
    End Function

    Public Shared Function GetAllLineTypes() As List(Of classLineType)
        Return Nothing
    End Function

    Public Shared Function GetLineTypeImageByName(name As String) As Image
        Return Nothing
    End Function

    ''' <summary>
    ''' The result is the cropped preview image for the given linetype, and its PNG file stays on
    ''' disk as a cache keyed by linetype name.
    ''' </summary>
    Public Shared Function GenLineTypeImage(lineTypeObjectId As ObjectId) As Image
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim imagePath As String = String.Empty
        Dim plotLineObjId As New ObjectId
        Dim startColor As Integer = 0

        'Create a Temporary Line to Plot
        Using tr As Transaction = db.TransactionManager.StartTransaction
            'Get the current space object ID
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim ltt As LinetypeTable = tr.GetObject(db.LinetypeTableId, OpenMode.ForRead)
            Dim ltr As LinetypeTableRecord = tr.GetObject(lineTypeObjectId, OpenMode.ForRead)

            Dim objectId As ObjectId = ltt(ltr.Name)

            Dim linetypeScale As Double = 1.0
            Dim offsetDistance As Double = 64.0
            Dim labelOffset As Double = 48

            ' This return happens before any line is added. Disposing the uncommitted transaction
            ' leaves the drawing unchanged.
            If Not ltt.Has(ltr.Name) Then
                Return Nothing
            End If
            imagePath = $"C:\Temp\Image\{ltr.Name}.png"

            ' startColor is 0, so the line lies on y = 0 from x -10 to 640. It spans the full
            ' width of the plot window, which starts at x 0.
            Dim line As New Line(New Point3d(-10, 50 * startColor, 0), New Point3d(640, 50 * startColor, 0))
            line.LinetypeScale = linetypeScale
            line.LinetypeId = objectId

            plotLineObjId = btr.AppendEntity(line)
            tr.AddNewlyCreatedDBObject(line, True)

            ' The commit makes the line part of the database, so the later plot can draw it.
            tr.Commit()
        End Using

        ' A PNG from an earlier call is reused, and the new temporary line is erased without
        ' plotting.
        If File.Exists(imagePath) Then
            'Delete the temporary line
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim tmpPlotLine As Line = TryCast(tr.GetObject(plotLineObjId, OpenMode.ForWrite), Line)
                tmpPlotLine.Erase()
                tr.Commit()
            End Using

            ' Image.FromFile keeps the file open until the returned image is disposed.
            Return Image.FromFile(imagePath)
        Else
            'Settings for plotting
            Dim plotConfigName As String = "PublishToWeb PNG.pc3"
            Dim paperSizeName As String = "VGA (640.00 x 480.00 Pixels)"


            Try
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim btr As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead)
                Dim acLayout As Layout = tr.GetObject(btr.LayoutId, OpenMode.ForRead)

                Dim pi As New PlotInfo()
                Dim ps As New PlotSettings(acLayout.ModelType)
                Dim pci As New PlotConfigInfo()
                Dim psv As PlotSettingsValidator = PlotSettingsValidator.Current

                ' The window runs 640 units wide and 480 tall, centered vertically on the line at
                ' y = 0, which matches the 640 x 480 pixel paper.
                Dim dExt As New Extents2d(
                    0,
                    -240 + 50 * startColor,
                    640,
                    240 + 50 * startColor
                )

                'Copy the Layout settings
                ps.CopyFrom(acLayout)
                ps.PlotPlotStyles = True
                ps.PrintLineweights = True

                'Set the window area to plot
                psv.SetPlotWindowArea(ps, dExt)

                'Set the PlotConfig
                psv.SetPlotType(ps, Autodesk.AutoCAD.DatabaseServices.PlotType.Window)
                psv.SetUseStandardScale(ps, True)
                psv.SetPlotRotation(ps, PlotRotation.Degrees000)
                psv.SetPlotCentered(ps, True)
                ' The media name uses underscores, so the paper name becomes
                ' "VGA_(640.00_x_480.00_Pixels)".
                psv.SetPlotConfigurationName(ps, plotConfigName, paperSizeName.Replace(" ", "_"))
                psv.SetStdScaleType(ps, StdScaleType.StdScale1To1)
                ' Refreshes the validator's device and media lists after the device and settings
                ' change.
                psv.RefreshLists(ps)

                pi.Layout = btr.LayoutId
                pi.OverrideSettings = ps

                'Validate the plot info
                Dim piv As New PlotInfoValidator()
                ' The plot info must validate before it goes to the engine. An invalid setup
                ' throws here and reaches the Catch below.
                piv.Validate(pi)

                Using pe As PlotEngine = PlotFactory.CreatePublishEngine()
                    Dim ppi As New PlotPageInfo()

                    ' Begin Plot
                    pe.BeginPlot(Nothing, Nothing)
                    ' Plotting to file is on, so the output is written to imagePath.
                    pe.BeginDocument(pi, doc.Name, Nothing, 1, True, imagePath)

                    ' Plot Page
                    pe.BeginPage(ppi, pi, True, Nothing)
                    pe.BeginGenerateGraphics(Nothing)
                    pe.EndGenerateGraphics(Nothing)
                    pe.EndPage(Nothing)

                    ' Close Plot
                    pe.EndDocument(Nothing)
                    pe.EndPlot(Nothing)
                End Using

                'Delete the temporary line
                Dim tmpPlotLine As Line = TryCast(tr.GetObject(plotLineObjId, OpenMode.ForWrite), Line)
                tmpPlotLine.Erase()

                'Image stuff
                Dim img_Original = Image.FromFile(imagePath)
                Dim img_Crop As New Bitmap(150, 50)
                Dim thumbGraph As Graphics
                img_Crop.SetResolution(300, 300)
                thumbGraph = Graphics.FromImage(img_Crop)
                Dim crop As Rectangle
                crop = New Rectangle(0, 0, 150, 50)
                ' Copies source pixels x 0 to 150 and rows 215 to 265 into the 150 x 50 bitmap.
                ' The line at y = 0 plots at the window's vertical center, row 240, which falls
                ' inside that strip.
                thumbGraph.DrawImage(img_Original, crop, 0, 215, 150, 50, GraphicsUnit.Pixel)
                ' The original is disposed before saving over the same path, because FromFile
                ' holds the file open.
                img_Original.Dispose()
                img_Crop.Save(imagePath)
                img_Crop.Dispose()
                thumbGraph.Dispose()

                tr.Commit()
            End Using
            Catch
                'Delete the temporary line
                Using trErase As Transaction = db.TransactionManager.StartTransaction()
                    ' The outer transaction has already been disposed, so its erase is rolled
                    ' back. The line from the first committed transaction still exists and is
                    ' erased here before the original exception is rethrown.
                    Dim tmpPlotLine As Line = TryCast(trErase.GetObject(plotLineObjId, OpenMode.ForWrite), Line)
                    tmpPlotLine.Erase()
                    trErase.Commit()
                End Using
                Throw
            End Try

            Return Image.FromFile(imagePath)
        End If

    End Function

    ''' <summary>
    ''' Feet-and-inch text becomes decimal feet. For example, 5' 6" gives 5 + 6/12 = "5.5", 12'
    ''' gives "12", and 6" gives "0.5". Text without either mark comes back unchanged.
    ''' </summary>
    Public Shared Function ConvertFeetAndInchesToDecimalFeet(value As String) As String
        If value.Contains("'") And value.Contains("""") Then
            ' Both parts must parse as numbers, or Double.Parse throws. Text after the inch mark
            ' is ignored once the mark is removed.
            Dim feet As Double = Double.Parse(value.Split("'")(0).Trim)
            Dim inches As Double = Double.Parse(value.Split("'")(1).Trim.Replace("""", ""))
            Return (feet + (inches / 12)).ToString
        ElseIf value.Contains("'") Then
            ' A feet-only value just loses its mark and is not checked for being numeric.
            Return value.Replace("'", "")
        ElseIf value.Contains("""") Then
            value = value.Replace("""", "")
            If IsNumeric(value) Then
                Return (Double.Parse(value) / 12).ToString
            End If
        End If

        ' A non-numeric inch-only value also ends here, with its inch marks already stripped.
        Return value
    End Function
End Class
