' Builds an Excel workbook through Office interop from the groups of families in
' MainWindow.GroupFamilies. The first sheet gets a fishbone drawing, the second a task table, and
' the third staircase chains of Why boxes. ExportXls computes point coordinates while walking the
' groups and calls the shape helpers (boxes, labels, arrows, the chevron head) to draw everything.
' While filling the table it calls Why once for each family and each member. Why and ExportXls
' share the module-level Why-sheet cursor fields, so ExportXls must reset them before the first
' Why call. Progress goes to the main window's progress bar through the WPF dispatcher, and the
' bar is reset when the export ends or fails.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports Excel = Microsoft.Office.Interop.Excel

Module ExcelExport

    ''' <summary>
    ''' Vertical cursor, in points, on the Why sheet. ExportXls sets it to 2 before drawing, and Why
    ''' moves it down through one chain and then back to 2, so every chain starts at the same
    ''' height.
    ''' </summary>
    Private rowWhy As Integer

    ''' <summary>
    ''' Horizontal cursor, in points, on the Why sheet. ExportXls sets it to 20, and each chain Why
    ''' draws leaves it further right. ExportXls then uses the final value to size the banner across
    ''' all chains.
    ''' </summary>
    Private colWhy As Integer

    ''' <summary>
    ''' Counter that ExportXls resets to 1 and Why increments once for each chain it draws.
    ''' </summary>
    Private IndexCol As Integer

    ''' <summary>
    ''' Delegate matching SetCheckBox, so the call can be re-sent to the UI thread through
    ''' Dispatcher.Invoke.
    ''' </summary>
    Public Delegate Sub SetCheckBoxCallback(ByVal value As Integer)

    ''' <summary>
    ''' Adds a multi-document flowchart shape with white centred text on a dark blue fill. The
    ''' argument order is left, top, width, height, so h is passed as the width and w as the height.
    ''' </summary>
    Public Sub BalloonBox(ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal c As Integer, ByVal r As Integer, ByVal h As Integer, ByVal w As Integer, ByVal n As String)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape
        oShp9 = xlWorkSheet.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeFlowchartMultidocument, c, r, h, w)
        oShp9.TextFrame.Characters().Text = n
        oShp9.Fill.ForeColor.RGB = RGB(51, 51, 153)
        oShp9.Line.ForeColor.RGB = RGB(255, 255, 255)
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Color = RGB(255, 255, 255)
        oShp9.TextFrame.Characters().Font.Name = "Cambria"
        oShp9.TextFrame.Characters().Font.Size = 14
        oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
    End Sub

    ''' <summary>
    ''' Draws a navy cube banner with white 14-point text and no inner margins. Here h is the width
    ''' and wys the height.
    ''' </summary>
    Public Sub TreeLabelBox(ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal c As Integer, ByVal r As Integer, ByVal h As Integer, ByVal n As String, ByVal wys As Integer)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape
        ' The shape is raised 10 points above r. For example, a call with r = 60 puts the top edge
        ' at 50.
        oShp9 = xlWorkSheet.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeCube, c, r - 10, h, wys)
        oShp9.BackgroundStyle = Microsoft.Office.Core.MsoBackgroundStyleIndex.msoBackgroundStylePreset1
        oShp9.TextFrame.Characters().Text = n
        oShp9.Fill.ForeColor.RGB = RGB(0, 0, 128)
        oShp9.Line.ForeColor.RGB = RGB(255, 255, 255)
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Color = RGB(255, 255, 255)
        oShp9.TextFrame.Characters().Font.Name = "Cambria"
        oShp9.TextFrame.Characters().Font.Size = 14
        oShp9.TextFrame.MarginBottom = 0
        oShp9.TextFrame.MarginLeft = 0
        oShp9.TextFrame.MarginTop = 0
        oShp9.TextFrame.MarginRight = 0
        oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
    End Sub

    ''' <summary>
    ''' Draws a fixed 200 x 30 cube holding the text n, coloured by Mark and then by nodeLevel.
    ''' ExportXls uses it for the boxes on the fishbone diagram.
    ''' </summary>
    Public Sub NormalBox(
                    ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet,
                    ByVal c As Integer,
                    ByVal r As Integer,
                    ByVal n As String,
                    ByVal nodeLevel As Single,
                    ByVal Mark As String)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape

        ' The fixed 30-point height is what lets ExportXls step rows by 35 and centre each
        ' connecting arrow at r + 15.
        oShp9 = xlWorkSheet.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeCube, c, r, 200, 30)
        oShp9.BackgroundStyle = Microsoft.Office.Core.MsoBackgroundStyleIndex.msoBackgroundStylePreset1
        oShp9.TextFrame.Characters().Text = n

        ' A non-empty Mark always wins and gives a red box. Otherwise level 0 and level 1 get
        ' their own colours, and any other level keeps the preset colour.
        If Mark <> "" Then
            oShp9.Fill.ForeColor.RGB = RGB(255, 0, 0)
            oShp9.Line.ForeColor.RGB = RGB(255, 0, 0)
        ElseIf nodeLevel = 0 Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 176, 240)
            oShp9.Line.ForeColor.RGB = RGB(0, 176, 240)
        ElseIf nodeLevel = 1 Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 176, 140)
            oShp9.Line.ForeColor.RGB = RGB(0, 176, 140)
        End If

        ' The gradient is applied after the fore colour is set, so it shades from the colour just
        ' chosen.
        oShp9.Fill.TwoColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalDown, 1)
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Color = RGB(0, 0, 0)
        oShp9.TextFrame.Characters().Font.Name = "./#Segoe UI"
        oShp9.TextFrame.Characters().Font.Size = 8

        oShp9.TextFrame.MarginBottom = 0
        oShp9.TextFrame.MarginLeft = 0
        oShp9.TextFrame.MarginTop = 0
        oShp9.TextFrame.MarginRight = 0

        oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter

        oShp9 = Nothing
    End Sub

    ''' <summary>
    ''' Same styling as NormalBox, but as a snipped-corner rectangle of any size, with an extra
    ''' colour for level 2. The task table places it exactly over the Mark cell.
    ''' </summary>
    Public Sub NormalBox1(
                    ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet,
                    ByVal c As Integer,
                    ByVal r As Integer,
                    ByVal w As Integer,
                    ByVal h As Integer,
                    ByVal n As String,
                    ByVal nodeLevel As Single,
                    ByVal Mark As String)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape

        ' The width and height come from the caller, here the bounds of the target worksheet cell.
        oShp9 = xlWorkSheet.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeSnip1Rectangle, c, r, w, h)
        oShp9.BackgroundStyle = Microsoft.Office.Core.MsoBackgroundStyleIndex.msoBackgroundStylePreset1
        oShp9.TextFrame.Characters().Text = n

        ' Same order of precedence as NormalBox: a Mark makes the box red before the level is
        ' looked at.
        If Mark <> "" Then
            oShp9.Fill.ForeColor.RGB = RGB(255, 0, 0)
            oShp9.Line.ForeColor.RGB = RGB(255, 0, 0)
        ElseIf nodeLevel = 0 Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 176, 240)
            oShp9.Line.ForeColor.RGB = RGB(0, 176, 240)
        ElseIf nodeLevel = 1 Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 176, 140)
            oShp9.Line.ForeColor.RGB = RGB(0, 176, 140)
        ElseIf nodeLevel = 2 Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 112, 192)
            oShp9.Line.ForeColor.RGB = RGB(0, 112, 192)
        End If

        oShp9.Fill.TwoColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalDown, 1)
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Color = RGB(0, 0, 0)
        oShp9.TextFrame.Characters().Font.Name = "./#Segoe UI"
        oShp9.TextFrame.Characters().Font.Size = 8

        oShp9.TextFrame.MarginBottom = 0
        oShp9.TextFrame.MarginLeft = 0
        oShp9.TextFrame.MarginTop = 0
        oShp9.TextFrame.MarginRight = 0

        oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter

        oShp9 = Nothing
    End Sub

    ''' <summary>
    ''' Draws a shape whose type number typ is cast straight to MsoAutoShapeType. Text is white
    ''' unless Mark is set, and a status of "Open" overrides every other colour choice. Used for the
    ''' task-table cells and the Why labels.
    ''' </summary>
    Public Sub NormalBox2(
                        ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet,
                        ByVal c As Integer,
                        ByVal r As Integer,
                        ByVal w As Integer,
                        ByVal h As Integer,
                        ByVal n As String,
                        ByVal nodeLevel As Single,
                        ByVal Mark As String, ByVal typ As Integer,
                        ByVal status As String)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape

        ' No check is made on typ. The cast passes the number through as it stands, so the caller
        ' decides the shape.
        oShp9 = xlWorkSheet.Shapes.AddShape(CType(typ, Microsoft.Office.Core.MsoAutoShapeType), c, r, w, h)

        oShp9.TextFrame.Characters().Text = n
        oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
        oShp9.TextFrame.Characters().Font.Color = RGB(255, 255, 255)
        ' Mark first: red fill with black text. Otherwise level 0 gets blue, and level 1 gets teal
        ' with left-aligned text. Level 2 gets a darker blue.
        If Mark <> "" Then
            oShp9.Fill.ForeColor.RGB = RGB(255, 0, 0)
            oShp9.Line.ForeColor.RGB = RGB(255, 0, 0)
            oShp9.TextFrame.Characters().Font.Color = RGB(0, 0, 0)
        ElseIf nodeLevel = 0 Then
            oShp9.Fill.ForeColor.RGB = RGB(79, 129, 189)
            oShp9.Line.ForeColor.RGB = RGB(0, 204, 255)
        ElseIf nodeLevel = 1 Then
            oShp9.Fill.ForeColor.RGB = RGB(33, 89, 104)
            oShp9.Line.ForeColor.RGB = RGB(51, 204, 204)
            oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
        ElseIf nodeLevel = 2 Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 112, 192)
            oShp9.Line.ForeColor.RGB = RGB(0, 112, 192)
        End If
        ' This runs after the Mark and level branch, so an item whose status is "Open" is drawn
        ' green even when it carries a Mark.
        If status = "Open" Then
            oShp9.Fill.ForeColor.RGB = RGB(0, 240, 0)
            oShp9.Line.ForeColor.RGB = RGB(0, 240, 0)
        End If
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Name = "./#Segoe UI"
        oShp9.TextFrame.Characters().Font.Size = 8
        oShp9.TextFrame.MarginBottom = 0
        oShp9.TextFrame.MarginLeft = 0
        oShp9.TextFrame.MarginTop = 0
        oShp9.TextFrame.MarginRight = 0
        oShp9 = Nothing
    End Sub

    ''' <summary>
    ''' Draws a shape of type typ filled and outlined in the given RGB colour, with white 8-point
    ''' centred text. Why uses it for the chain title and for each answer box.
    ''' </summary>
    Public Sub NormalBox3(ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal c As Integer, ByVal r As Integer, ByVal w As Integer, ByVal h As Integer, ByVal n As String, ByVal colorR As Integer, ByVal ColorG As Integer, ByVal colorB As Integer, ByVal typ As Integer)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape
        oShp9 = xlWorkSheet.Shapes.AddShape(CType(typ, Microsoft.Office.Core.MsoAutoShapeType), c, r, w, h)
        oShp9.TextFrame.Characters().Text = n
        oShp9.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        oShp9.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
        oShp9.TextFrame.Characters().Font.Color = RGB(255, 255, 255)
        oShp9.Fill.ForeColor.RGB = RGB(colorR, ColorG, colorB)
        oShp9.Line.ForeColor.RGB = RGB(colorR, ColorG, colorB)
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Name = "./#Segoe UI"
        oShp9.TextFrame.Characters().Font.Size = 8
        oShp9.TextFrame.MarginBottom = 0
        oShp9.TextFrame.MarginLeft = 0
        oShp9.TextFrame.MarginTop = 0
        oShp9.TextFrame.MarginRight = 0
    End Sub

    ''' <summary>
    ''' Draws the fishbone head as a 200 x 50 red chevron with a gradient, then adds a 3D extrusion.
    ''' ExportXls passes r = spine - 25, so the chevron is centred on the spine.
    ''' </summary>
    Public Sub HeadFishBox(ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal c As Integer, ByVal r As Integer, ByVal n As String)
        Dim oShp9 As Microsoft.Office.Interop.Excel.Shape
        oShp9 = xlWorkSheet.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeChevron, c, r, 200, 50)
        oShp9.BackgroundStyle = Microsoft.Office.Core.MsoBackgroundStyleIndex.msoBackgroundStylePreset1
        oShp9.TextFrame.Characters().Text = n
        oShp9.Fill.ForeColor.RGB = RGB(255, 0, 0)
        oShp9.Fill.TwoColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalDown, 1)
        oShp9.Line.ForeColor.RGB = RGB(236, 236, 236)
        oShp9.Line.Weight = 1.0!
        oShp9.TextFrame.Characters().Font.Color = RGB(0, 0, 0)
        oShp9.TextFrame.Characters().Font.Name = "./#Segoe UI"
        oShp9.TextFrame.Characters().Font.Size = 10
        oShp9.TextFrame.MarginBottom = 0
        oShp9.TextFrame.MarginLeft = 0
        oShp9.TextFrame.MarginTop = 0
        oShp9.TextFrame.MarginRight = 0
        ' The extrusion is set on the shape's ThreeD format after the text and fill, giving the
        ' head a depth of 20 points toward the top right.
        Dim pf As Excel.ThreeDFormat = oShp9.ThreeD
        ' Add extruded shape
        pf.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
        pf.Depth = 20
        pf.ExtrusionColor.RGB = RGB(254, 165, 165)
        pf.SetExtrusionDirection(Microsoft.Office.Core.MsoPresetExtrusionDirection.msoExtrusionTopRight)
        pf.PresetLightingDirection = Microsoft.Office.Core.MsoPresetLightingDirection.msoLightingRight
    End Sub

    ''' <summary>
    ''' Draws a vertical line from (c, r) to (c, h) with a stealth arrowhead at the (c, h) end. The
    ''' arrow points down when h &gt; r and up when h &lt; r. ExportXls uses both directions to
    ''' reach the spine.
    ''' </summary>
    Public Sub ArrowTreeDown(ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal c As Integer, ByVal r As Integer, ByVal h As Integer, ByVal indx As Single)
        Dim ArrowBoxDown As Microsoft.Office.Interop.Excel.Shape

        ' AddLine takes the begin x, begin y, end x and end y. Every arrow drawn here is given the
        ' same shape name.
        ArrowBoxDown = xlWorkSheet.Shapes.AddLine(c, r, c, h)
        ArrowBoxDown.Name = "ArrowDown"
        ArrowBoxDown.Line.EndArrowheadStyle = Microsoft.Office.Core.MsoArrowheadStyle.msoArrowheadStealth
        ArrowBoxDown.Line.ForeColor.RGB = RGB(0, 176, 240)
        ArrowBoxDown.Line.Weight = 1.0!
        ArrowBoxDown.Line.Style = Microsoft.Office.Core.MsoLineStyle.msoLineThickThin

    End Sub

    ''' <summary>
    ''' Draws a horizontal arrow along y = r from x = c to x = w. w is the end x coordinate, not a
    ''' length.
    ''' </summary>
    Public Sub ArrowRight(ByVal xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal c As Integer, ByVal r As Integer, ByVal w As Integer)
        Dim ArrowBoxRight As Microsoft.Office.Interop.Excel.LineFormat

        ' Only the line format is kept, because colour and arrowhead are all that get set.
        ArrowBoxRight = xlWorkSheet.Shapes.AddLine(c, r, w, r).Line
        ArrowBoxRight.EndArrowheadStyle = Microsoft.Office.Core.MsoArrowheadStyle.msoArrowheadStealth
        ArrowBoxRight.ForeColor.RGB = RGB(0, 176, 240)

    End Sub

    ''' <summary>
    ''' Styles a range with a centred rectangular gradient from white to the given colour, wrapped
    ''' centred 10-point text, thin inner borders and a double outer border.
    ''' </summary>
    Public Sub Format1(ByVal exrange As Microsoft.Office.Interop.Excel.Range, ByVal colorR As Integer, ByVal ColorG As Integer, ByVal colorB As Integer)
        exrange.Font.Size = 10
        exrange.Font.Name = "./#Segoe UI"
        exrange.WrapText = True
        ' RectangleLeft and RectangleTop of 0.5 place the gradient's centre point in the middle of
        ' each cell. The stops are cleared first so that only the two added stops remain.
        With exrange.Interior
            .Pattern = Excel.XlPattern.xlPatternRectangularGradient
            .Gradient.RectangleLeft = 0.5
            .Gradient.RectangleTop = 0.5
            .Gradient.ColorStops.Clear()
            .Gradient.ColorStops.Add(0).Color = RGB(255, 255, 255)
            .Gradient.ColorStops.Add(1).Color = RGB(colorR, ColorG, colorB)
        End With
        exrange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        exrange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
        exrange.Borders.LineStyle = Excel.XlLineStyle.xlContinuous
        exrange.BorderAround(Excel.XlLineStyle.xlDouble, Excel.XlBorderWeight.xlHairline, Excel.XlColorIndex.xlColorIndexAutomatic)
    End Sub

    ''' <summary>
    ''' Like Format1, but the gradient runs from dark navy to the given colour, with near-white text
    ''' for contrast.
    ''' </summary>
    Public Sub Format2(ByVal exrange As Microsoft.Office.Interop.Excel.Range, ByVal colorR As Integer, ByVal ColorG As Integer, ByVal colorB As Integer)
        exrange.Font.Size = 10
        exrange.Font.Name = "./#Segoe UI"
        exrange.Font.Color = RGB(245, 245, 245)
        exrange.WrapText = True
        With exrange.Interior
            .Pattern = Excel.XlPattern.xlPatternRectangularGradient
            .Gradient.RectangleLeft = 0.5
            .Gradient.RectangleTop = 0.5
            .Gradient.ColorStops.Clear()
            .Gradient.ColorStops.Add(0).Color = RGB(0, 32, 96)
            .Gradient.ColorStops.Add(1).Color = RGB(colorR, ColorG, colorB)
        End With
        exrange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        exrange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
        exrange.Borders.LineStyle = Excel.XlLineStyle.xlContinuous
        exrange.BorderAround(Excel.XlLineStyle.xlDouble, Excel.XlBorderWeight.xlHairline, Excel.XlColorIndex.xlColorIndexAutomatic)
    End Sub

    ''' <summary>
    ''' Applies the same formatting as Format2. ExportXls uses it for the task-table header row.
    ''' </summary>
    Public Sub Format3(ByVal exrange As Microsoft.Office.Interop.Excel.Range, ByVal colorR As Integer, ByVal ColorG As Integer, ByVal colorB As Integer)
        exrange.Font.Size = 10
        exrange.Font.Name = "./#Segoe UI"
        exrange.Font.Color = RGB(245, 245, 245)
        exrange.WrapText = True
        With exrange.Interior
            .Pattern = Excel.XlPattern.xlPatternRectangularGradient
            .Gradient.RectangleLeft = 0.5
            .Gradient.RectangleTop = 0.5
            .Gradient.ColorStops.Clear()
            .Gradient.ColorStops.Add(0).Color = RGB(0, 32, 96)
            .Gradient.ColorStops.Add(1).Color = RGB(colorR, ColorG, colorB)
        End With
        exrange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        exrange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
        exrange.Borders.LineStyle = Excel.XlLineStyle.xlContinuous
        exrange.BorderAround(Excel.XlLineStyle.xlDouble, Excel.XlBorderWeight.xlHairline, Excel.XlColorIndex.xlColorIndexAutomatic)
    End Sub

    ''' <summary>
    ''' Sets the progress bar on the main window to value. Any thread may call it, because a call
    ''' from off the UI thread is re-sent through the dispatcher.
    ''' </summary>
    Friend Sub SetCheckBox(ByVal value As Integer)

        ' WPF elements may only be touched on the dispatcher's own thread. When CheckAccess is
        ' true, the windows are updated directly.
        If Application.Current.Dispatcher.CheckAccess() Then
            For Each window In Application.Current.Windows
                If window.GetType().ToString() = "Landanix.MainWindow" Then
                    window.ProgressBar1.value = value
                End If
            Next
        Else
            ' From another thread, the call runs itself again on the UI thread with the same
            ' value, where CheckAccess then succeeds.
            Application.Current.Dispatcher.Invoke(New SetCheckBoxCallback(AddressOf SetCheckBox), value)
        End If
    End Sub

    ''' <summary>
    ''' Parameterless delegate used to run UpdateProgressBar and similar methods through
    ''' Dispatcher.Invoke.
    ''' </summary>
    Public Delegate Sub ProgressBarDelegate()

    ''' <summary>
    ''' Moves the progress bar of the matching main window up by one. The bar is shown on the step
    ''' that takes it from 0 to 1, the first after StopProgressBar resets it. The window is found by
    ''' its runtime type name and accessed late-bound.
    ''' </summary>
    Private Sub UpdateProgressBar()
        For Each window In Application.Current.Windows
            If window.GetType().ToString() = "Landanix.MainWindow" Then
                window.ProgressBar1.value = window.ProgressBar1.value + 1
                ' Only the first step makes the bar visible, because it is hidden again when
                ' StopProgressBar sets it back to 0.
                If window.ProgressBar1.value = 1 Then
                    window.ProgressBar1.Visibility = Visibility.Visible
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets the main window's progress bar to 0 and hides it. ExportXls calls it on both success
    ''' and failure.
    ''' </summary>
    Private Sub StopProgressBar()
        For Each window In Application.Current.Windows
            If window.GetType().ToString() = "Landanix.MainWindow" Then
                window.ProgressBar1.value = 0
                window.ProgressBar1.Visibility = Visibility.Hidden
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the three-sheet workbook from dg and MainWindow.GroupFamilies. In order, it draws the
    ''' fishbone (groups 0-2 above the spine, 3-5 below), then fills the task table, calling Why for
    ''' each row, then formats the table and shows Excel. A failure at any step is caught below.
    ''' </summary>
    Public Sub ExportXls(ByVal dg As DataGrid)
        Dim appXL As Microsoft.Office.Interop.Excel.Application = Nothing
        Try
            ' First progress step. Further steps follow for each of the six fishbone groups and
            ' each table group.
            Application.Current.Dispatcher.Invoke(DirectCast(AddressOf UpdateProgressBar, ProgressBarDelegate), System.Windows.Threading.DispatcherPriority.Background)
            ' Assumes the application's first window is the MainWindow. If it is not, the cast
            ' throws and the Catch block reports it.
            Dim mymainwindow As MainWindow = CType(Application.Current.Windows(0), MainWindow)
            ' The Why cursors are reset before any Why call, so a second export starts its chains
            ' from the same origin.
            rowWhy = 2
            colWhy = 20
            IndexCol = 1
            appXL = New Microsoft.Office.Interop.Excel.Application
            ' Turns off Excel prompts so that adding and renaming sheets does not stop for a
            ' dialog.
            appXL.DisplayAlerts = False
            Dim wbXl As Microsoft.Office.Interop.Excel.Workbook = appXL.Workbooks.Add
            ' A new workbook has as many sheets as Excel's settings give. Sheets are added until
            ' there are at least three, and with three or more nothing is added.
            Select Case wbXl.Sheets.Count
                Case 1
                    wbXl.Sheets.Add()
                    wbXl.Sheets.Add()
                Case 2
                    wbXl.Sheets.Add()
            End Select
            ' Sheets 1-3 become the diagram, the task table and the Why sheet. The order of
            ' addition does not matter, because all three are renamed here.
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet = wbXl.Worksheets(1)
            Dim xlWorkSheetTabela As Microsoft.Office.Interop.Excel.Worksheet = wbXl.Worksheets(2)
            Dim wsWhy As Microsoft.Office.Interop.Excel.Worksheet = wbXl.Worksheets(3)
            xlWorkSheet.Name = "Ishikawa Diagram"
            xlWorkSheetTabela.Name = "Tasks List"
            wsWhy.Name = "5Why"

            ' Each sheet is activated before the ActiveWindow settings are applied, since zoom and
            ' gridlines belong to the active sheet's window. The diagram sheet is activated last,
            ' so it is the one shown.
            wsWhy.Activate()
            appXL.ActiveWindow.Zoom = 90
            xlWorkSheetTabela.Activate()
            appXL.ActiveWindow.DisplayGridlines = False
            xlWorkSheet.Activate()
            appXL.ActiveWindow.DisplayGridlines = False
            appXL.ActiveWindow.DisplayHeadings = False
            appXL.ActiveWindow.DisplayFormulas = False
            appXL.ActiveWindow.Zoom = 80
            ' A large fixed block gets uniform columns and font. Shapes float over it, so the grid
            ' only serves as a background.
            Dim exrange As Microsoft.Office.Interop.Excel.Range = xlWorkSheet.Range("A1:Z1000")
            xlWorkSheet.Columns("A:Z").ColumnWidth = 10
            xlWorkSheet.Range("A3:Z1000").WrapText = True
            exrange.Font.Name = "Cambria"
            exrange.Font.Size = 11
            ' Tints the background of the diagram area.
            xlWorkSheet.Range("A1:AR300").Interior.Color = RGB(250, 224, 228)

            ' Title banner 1000 points wide across the top of the diagram.
            TreeLabelBox(xlWorkSheet, 1, 1, 1000, "Ishikawa Diagram", 30)
            'nagłówek
            xlWorkSheet.Range("S1:V1").Merge()
            ' Project details go in merged S:V cells, one row each starting at column 19.
            xlWorkSheet.Cells(1, 19) = "Project Name : " & mymainwindow.NewBelvalixProject.ProjectName

            xlWorkSheet.Range("S2:V2").Merge()
            xlWorkSheet.Cells(2, 19) = "Project Creation Date : " & mymainwindow.NewBelvalixProject.ProjectCreationDate

            xlWorkSheet.Range("S3:V3").Merge()
            xlWorkSheet.Cells(3, 19) = "Project Leader : " & mymainwindow.NewBelvalixProject.ProjectOwner.NewUserNameAndSurname

            xlWorkSheet.Range("S4:V4").Merge()
            xlWorkSheet.Cells(4, 19) = "Project Team : "
            ' Team members are listed from row 5 down, each in its own merged S:V row and numbered
            ' from 1. For example, three users fill rows 5-7 as 1), 2) and 3).
            Dim countPT As Integer = 0
            For Each t As UsersClass In mymainwindow.NewBelvalixProject.ProjectUsers
                xlWorkSheet.Range("S" & (countPT + 5) & ":V" & (countPT + 5)).Merge()
                xlWorkSheet.Cells(countPT + 5, 19) = countPT + 1 & ")" & t.NewUserNameAndSurname
                countPT = countPT + 1
            Next
            'koniec nagł
            '5why
            wsWhy.Range("A1:DK100").Interior.Color = RGB(253, 233, 217)
            ' maxX is the spine x of the current group column. x is the running y inside that
            ' column, and x1 records the lowest y reached above the spine, starting at least at
            ' 320.
            Dim maxX As Integer = 60
            Dim x As Integer = 60
            ' Starting x1 at 320 keeps the spine at least 350 points down even when the upper
            ' groups are short.
            Dim x1 As Integer = 320
            Dim p As String
            ' Upper half: groups 0-2 go in three columns 300 points apart, at x = 60, 360 and 660,
            ' each headed by the label named in settings.
            For counter As Integer = 0 To 2
                Application.Current.Dispatcher.Invoke(DirectCast(AddressOf UpdateProgressBar, ProgressBarDelegate), System.Windows.Threading.DispatcherPriority.Background)
                If counter = 0 Then p = My.Settings.MainNode1
                If counter = 1 Then p = My.Settings.MainNode2
                If counter = 2 Then p = My.Settings.MainNode3
                ' The label sits at y 50 (60 minus TreeLabelBox's 10-point lift), and the first
                ' family starts 45 points lower at 105.
                TreeLabelBox(xlWorkSheet, maxX, x, 250, p, 30)
                x = x + 45

                ' Families are indented 20 points and their members 40 points from the column
                ' line. Each box takes a 35-point row: 30 of box and 5 of gap.
                For Each item As Family In MainWindow.GroupFamilies.Item(counter)
                    NormalBox(xlWorkSheet, maxX + 20, x, item.Name, 0, item.Mark)
                    ' Each connector starts on the column line and ends at the box's left edge, 15
                    ' points down, at the box's vertical middle.
                    ArrowRight(xlWorkSheet, maxX, x + 15, maxX + 20)
                    x = x + 35

                    ' Tracks the deepest point of any upper column. For example, two families with
                    ' one member each end at x = 245, which leaves x1 at 320.
                    If x > x1 Then x1 = x

                    For Each itm As FamilyMember In item.Members
                        NormalBox(xlWorkSheet, maxX + 40, x, itm.Name, 1, itm.Mark)
                        ArrowRight(xlWorkSheet, maxX, x + 15, maxX + 40)
                        x = x + 35

                        If x > x1 Then x1 = x

                    Next
                Next
                ' The next column starts again from the top, 300 points to the right.
                x = 60
                maxX = maxX + 300
            Next
            ' The spine is drawn 30 points below the deepest upper box. With x1 = 320 it runs at y
            ' = 350.
            x1 = x1 + 30
            maxX = 60
            x = 60
            ' Draws the three upper column lines from y 60 down to the spine, each with its
            ' arrowhead on the spine.
            For c As Integer = 1 To 3
                ' The last argument is a fixed 1.0.
                ArrowTreeDown(xlWorkSheet, maxX, x, x1, 1.0!)
                x = 60
                maxX = maxX + 300
            Next

            maxX = 60
            ' The spine runs from x 60 to 950, which puts its arrowhead inside the chevron head
            ' that starts at 920.
            ArrowRight(xlWorkSheet, maxX, x1, 950)
            ' The head is placed at top x1 - 25 so that its 50-point height is centred on the
            ' spine.
            HeadFishBox(xlWorkSheet, 920, x1 - 25, MainWindow.CurrentProjectName)
            maxX = 60
            ' Lower half: boxes start 30 points below the spine.
            x = x1 + 30
            ' y1 is the y of the lower labels. It starts at x1 + 290 and grows to 65 points below
            ' the deepest lower box. For example, with x1 = 350 it starts at 640.
            Dim y1 As Integer = 320 + x1 - 30
            ' Groups 3-5 are laid out the same way as the upper groups, in the same three columns,
            ' but below the spine.
            For counter As Integer = 3 To 5
                Application.Current.Dispatcher.Invoke(DirectCast(AddressOf UpdateProgressBar, ProgressBarDelegate), System.Windows.Threading.DispatcherPriority.Background)
                For Each item As Family In MainWindow.GroupFamilies.Item(counter)

                    NormalBox(xlWorkSheet, maxX + 20, x, item.Name, 0, item.Mark)
                    ArrowRight(xlWorkSheet, maxX, x + 15, maxX + 20)
                    x = x + 35

                    ' Unlike x1 above, y1 is pushed to 65 points past the deepest row, which
                    ' leaves room for the label under the last box.
                    If x > y1 Then y1 = x + 65

                    For Each itm As FamilyMember In item.Members
                        NormalBox(xlWorkSheet, maxX + 40, x, itm.Name, 1, itm.Mark)
                        ArrowRight(xlWorkSheet, maxX, x + 15, maxX + 40)
                        x = x + 35
                        If x > y1 Then y1 = x + 65
                    Next
                Next
                ' The next lower column restarts just under the spine.
                x = x1 + 30
                maxX = maxX + 300
            Next counter
            maxX = 60
            x = x1
            ' Draws the lower column lines and their labels, named by the last three settings
            ' nodes.
            For counter As Integer = 1 To 3
                If counter = 1 Then p = My.Settings.MainNode4
                If counter = 2 Then p = My.Settings.MainNode5
                If counter = 3 Then p = My.Settings.MainNode6

                ' The line runs from the label at y1 up to the spine, so its arrowhead points up
                ' at the spine.
                ArrowTreeDown(xlWorkSheet, maxX, y1, x1, 1.0!)
                ' The label is drawn over the bottom end of its line. All three lower labels share
                ' the same y1.
                TreeLabelBox(xlWorkSheet, maxX, y1, 250, p, 30)
                x = x1
                maxX = maxX + 300
            Next counter
            'Tabelka

            xlWorkSheetTabela.Columns("A:K").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            ' Rows get a fixed height of 30, which matches the heights that the cell-sized shapes
            ' below inherit.
            xlWorkSheetTabela.Rows("1:1000").RowHeight = 30
            xlWorkSheetTabela.Rows("2:1000").Font.Color = RGB(120, 120, 120)
            xlWorkSheetTabela.Range("B2:B1000").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

            ' The header row A:K gets the dark gradient styling.
            Format3(xlWorkSheetTabela.Range("A1:K1"), 0, 112, 192)

            xlWorkSheetTabela.Columns(1).ColumnWidth = 12
            xlWorkSheetTabela.Columns(2).ColumnWidth = 30
            xlWorkSheetTabela.Columns(3).ColumnWidth = 12
            xlWorkSheetTabela.Columns(4).ColumnWidth = 6
            xlWorkSheetTabela.Columns(5).ColumnWidth = 70
            xlWorkSheetTabela.Columns(6).ColumnWidth = 18
            xlWorkSheetTabela.Columns(7).ColumnWidth = 10
            xlWorkSheetTabela.Columns(8).ColumnWidth = 8
            xlWorkSheetTabela.Columns(9).ColumnWidth = 8
            xlWorkSheetTabela.Columns(10).ColumnWidth = 10
            xlWorkSheetTabela.Columns(11).ColumnWidth = 12

            ' Headers come from grid columns 0 and 2-11. Grid column 1 is not copied, so sheet
            ' column B takes grid column 2's header.
            xlWorkSheetTabela.Cells(1, 1) = dg.Columns(0).Header
            xlWorkSheetTabela.Cells(1, 2) = dg.Columns(2).Header
            xlWorkSheetTabela.Cells(1, 3) = dg.Columns(3).Header
            xlWorkSheetTabela.Cells(1, 4) = dg.Columns(4).Header
            xlWorkSheetTabela.Cells(1, 5) = dg.Columns(5).Header
            xlWorkSheetTabela.Cells(1, 6) = dg.Columns(6).Header
            xlWorkSheetTabela.Cells(1, 7) = dg.Columns(7).Header
            xlWorkSheetTabela.Cells(1, 8) = dg.Columns(8).Header
            xlWorkSheetTabela.Cells(1, 9) = dg.Columns(9).Header
            xlWorkSheetTabela.Cells(1, 10) = dg.Columns(10).Header
            xlWorkSheetTabela.Cells(1, 11) = dg.Columns(11).Header

            ' maxy is the next free table row. It ends one past the last row written, which is why
            ' the ranges below use maxy - 1.
            Dim maxy As Integer = 2
            ' Walks every group, with one progress step each. Each family row is followed by one
            ' row per member.
            For Each gr In MainWindow.GroupFamilies
                Application.Current.Dispatcher.Invoke(DirectCast(AddressOf UpdateProgressBar, ProgressBarDelegate), System.Windows.Threading.DispatcherPriority.Background)
                For Each item As Family In gr
                    ' The family row gets black top and bottom borders across B:K and no side
                    ' edges, so rows read as horizontal bands.
                    exrange = xlWorkSheetTabela.Range("B" & maxy & ":K" & maxy)
                    exrange.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
                    exrange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Color = RGB(0, 0, 0)

                    exrange.Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                    exrange.Borders(Excel.XlBordersIndex.xlEdgeTop).Color = RGB(0, 0, 0)

                    ' The side edges of the banded row are cleared so that it reads as one strip.
                    exrange.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    exrange.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone

                    ' Shapes are sized from the cell's Left, Top, Width and Height in points. The
                    ' category shape covers column A completely, and the name shape column B.
                    NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 1).left, Integer), CType(xlWorkSheetTabela.Cells(maxy, 1).top, Integer), CType(xlWorkSheetTabela.Cells(maxy, 1).width, Integer), xlWorkSheetTabela.Cells(maxy, 1).height, item.CategoryName, 0, "", 1, "")

                    ' The leading space pads the name away from the shape's edge.
                    NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 2).left, Integer), CType(xlWorkSheetTabela.Cells(maxy, 2).top, Integer), CType(xlWorkSheetTabela.Cells(maxy, 2).width, Integer), xlWorkSheetTabela.Cells(maxy, 2).height, " " & item.Name, 0, "", 155, "")

                    ' A family row gets columns C-K only when it has an Action. Member rows below
                    ' are always filled.
                    If item.Action <> "" Then
                        xlWorkSheetTabela.Cells(maxy, 3) = item.Mark
                        If item.Mark <> "" Then
                            ' A red box is laid over the Mark cell, with the mark text written
                            ' again inside it.
                            NormalBox1(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 3).left, Integer), CType(xlWorkSheetTabela.Cells(maxy, 3).top, Integer), xlWorkSheetTabela.Cells(maxy, 3).width, xlWorkSheetTabela.Cells(maxy, 3).height, item.Mark, 0, item.Mark)
                        End If

                        xlWorkSheetTabela.Cells(maxy, 4) = item.Weight
                        xlWorkSheetTabela.Cells(maxy, 5) = item.Action
                        xlWorkSheetTabela.Cells(maxy, 6) = item.Owner
                        ' The owner shape is inset 5 points on each side. For example, a
                        ' 30-point-high cell gives a 20-point-high shape.
                        NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 6).left + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 6).top + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 6).width - 10, Integer), xlWorkSheetTabela.Cells(maxy, 6).height - 10, item.Owner, 0, "", 155, "")
                        ' A date whose year formats as 0001 is the unset DateTime default, so the
                        ' cell is left blank.
                        If Format(item.StartDate, "yyyy") <> "0001" Then xlWorkSheetTabela.Cells(maxy, 7) = Format(item.StartDate, My.Settings.DateFormat)

                        xlWorkSheetTabela.Cells(maxy, 8) = item.Priority
                        xlWorkSheetTabela.Cells(maxy, 9) = item.CorrectiveAction

                        If Format(item.CloseDate, "yyyy") <> "0001" Then xlWorkSheetTabela.Cells(maxy, 10) = Format(item.CloseDate, My.Settings.DateFormat)

                        xlWorkSheetTabela.Cells(maxy, 11) = item.Status
                        ' Passing the status as the status argument makes NormalBox2 colour the
                        ' shape green when it is "Open".
                        NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 11).left + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 11).top + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 11).width - 10, Integer), xlWorkSheetTabela.Cells(maxy, 11).height - 10, item.Status, 0, "", 155, item.Status)

                    End If
                    ' The Why chain is drawn whether or not the row has an Action. Why itself
                    ' skips lists that are all blank.
                    Why(wsWhy, item.WhyList, item.Name, item.Mark)
                    maxy = maxy + 1
                    ' Member rows repeat the family row's banding. Column A stays without a shape,
                    ' and the name shape uses level 1 styling.
                    For Each itm As FamilyMember In item.Members
                        exrange = xlWorkSheetTabela.Range("B" & maxy & ":K" & maxy)
                        exrange.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
                        exrange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Color = RGB(0, 0, 0)

                        exrange.Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                        exrange.Borders(Excel.XlBordersIndex.xlEdgeTop).Color = RGB(0, 0, 0)

                        exrange.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                        exrange.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone

                        ' Level 1 styling gives the member name a teal, left-aligned shape, so it
                        ' stands out from the family rows.
                        NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 2).left, Integer), CType(xlWorkSheetTabela.Cells(maxy, 2).top, Integer), CType(xlWorkSheetTabela.Cells(maxy, 2).width, Integer), xlWorkSheetTabela.Cells(maxy, 2).height, " " & itm.Name, 1, "", 155, "")
                        xlWorkSheetTabela.Cells(maxy, 3) = itm.Mark
                        If itm.Mark <> "" Then
                            NormalBox1(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 3).left, Integer), CType(xlWorkSheetTabela.Cells(maxy, 3).top, Integer), xlWorkSheetTabela.Cells(maxy, 3).width, xlWorkSheetTabela.Cells(maxy, 3).height, itm.Mark, 1, itm.Mark)
                        End If
                        xlWorkSheetTabela.Cells(maxy, 4) = itm.Weight
                        xlWorkSheetTabela.Cells(maxy, 5) = itm.Action
                        xlWorkSheetTabela.Cells(maxy, 6) = itm.Owner
                        NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 6).left + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 6).top + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 6).width - 10, Integer), xlWorkSheetTabela.Cells(maxy, 6).height - 10, itm.Owner, 0, "", 155, "")
                        ' An unset start date (year 0001) leaves column G blank, as for families.
                        If Format(itm.StartDate, "yyyy") <> "0001" Then xlWorkSheetTabela.Cells(maxy, 7) = Format(itm.StartDate, My.Settings.DateFormat)
                        xlWorkSheetTabela.Cells(maxy, 8) = itm.Priority

                        xlWorkSheetTabela.Cells(maxy, 9) = itm.CorrectiveAction

                        If Format(itm.CloseDate, "yyyy") <> "0001" Then xlWorkSheetTabela.Cells(maxy, 10) = Format(itm.CloseDate, My.Settings.DateFormat)
                        xlWorkSheetTabela.Cells(maxy, 11) = itm.Status
                        NormalBox2(xlWorkSheetTabela, CType(xlWorkSheetTabela.Cells(maxy, 11).left + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 11).top + 5, Integer), CType(xlWorkSheetTabela.Cells(maxy, 11).width - 10, Integer), xlWorkSheetTabela.Cells(maxy, 11).height - 10, itm.Status, 0, "", 155, itm.Status)
                        ' Each member's chain follows its family's chain on the Why sheet, in
                        ' table order.
                        Why(wsWhy, itm.WhyList, itm.Name, itm.Mark)
                        maxy = maxy + 1
                    Next

                Next

            Next
            ' colWhy now sits past the last chain, so this title stretches across every chain
            ' drawn, plus 100 points.
            TreeLabelBox(wsWhy, 1, 1, colWhy + 100, "5Why Analysis", 30)
            ' A 7-point strip drawn at y 540 (550 minus the 10-point lift), as wide as the title
            ' banner.
            TreeLabelBox(wsWhy, 1, 550, colWhy + 100, "", 7)
            ' Styling covers only the rows actually written, from row 2 through maxy - 1.
            exrange = xlWorkSheetTabela.Range("A2:K" & (maxy - 1))
            exrange.Font.Name = "./#Segoe UI"
            exrange.Font.Size = 9
            exrange.WrapText = True
            exrange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            exrange = xlWorkSheetTabela.Range("G2:G" & (maxy - 1))
            exrange.Font.Color = RGB(0, 112, 192)

            exrange = xlWorkSheetTabela.Range("I2:I" & (maxy - 1))
            exrange.Font.Color = RGB(255, 85, 0)

            exrange = xlWorkSheetTabela.Range("J2:J" & (maxy - 1))
            exrange.Font.Color = RGB(0, 112, 192)

            exrange = xlWorkSheetTabela.Range("A2:K" & (maxy - 1))
            exrange.BorderAround(Excel.XlLineStyle.xlDouble, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)

            xlWorkSheetTabela.Range("E2:E" & (maxy - 1)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
            xlWorkSheetTabela.Range("A2:A" & (maxy - 1)).Interior.Color = RGB(64, 64, 64)

            ' Shades the columns just right of the table, L:P, down to the last row.
            xlWorkSheetTabela.Range("L1:P" & (maxy - 1)).Interior.Color = RGB(64, 64, 64)
            ' Excel stays hidden while it is drawing and is shown at the end. The workbook is
            ' left open and unsaved for the user.
            appXL.Visible = True
            ' Excel is maximised after being made visible.
            appXL.WindowState = Excel.XlWindowState.xlMaximized
            StopProgressBar()
        Catch ex As Exception
            ' Any exception stops the export at the failing step. Only its message is shown, and
            ' Excel, once created, is shown with the sheets drawn so far.
            If appXL IsNot Nothing Then appXL.Visible = True
            ' The exception message is shown in a modal window before the progress bar is reset.
            Dim mesg As New MessageWindow("GeneralErr", ex.Message)
            mesg.ShowDialog()
            StopProgressBar()
        End Try
    End Sub

    ''' <summary>
    ''' Draws one Why chain for a table row: the Mark label, a grey title box with the row's name,
    ''' then one "Why ?" tag and answer box for each list entry. Each tag and answer pair moves 20
    ''' points right and 60 points down. This produces the staircase.
    ''' </summary>
    Public Sub Why(ByVal xlWorkSheet As Excel.Worksheet, ByVal lista As List(Of String), ByVal nazwa As String, ByVal Mark As String)

        ' A list of exactly five blank strings draws nothing and leaves the cursors unchanged. A
        ' list of another length, or one with any text, is drawn.
        If lista.Where(Function(s) s = "").Count <> 5 Then
            rowWhy = rowWhy + 80
            ' The label sits 80 points below the current row, and the title box 25 points under
            ' the label.
            TreeLabelBox(xlWorkSheet, colWhy, rowWhy, 250, Mark, 30)
            NormalBox3(xlWorkSheet, colWhy, rowWhy + 25, 250, 25, nazwa, 127, 127, 127, 155)

            ' The steps start 50 points below the label.
            rowWhy = rowWhy + 50
            IndexCol = IndexCol + 1

            Dim clr As Integer
            Dim clg As Integer
            Dim clb As Integer

            ' The answer colour depends on Mark. Marks other than the three listed, including an
            ' empty one, get a mauve fill.
            Select Case Mark
                Case "Root Cause"
                    clr = 0
                    clg = 112
                    clb = 192
                Case "Escape Point"
                    clr = 228
                    clg = 108
                    clb = 10
                Case "Systemic Issue"
                    clr = 250
                    clg = 192
                    clb = 144
                Case Else
                    clr = 150
                    clg = 112
                    clb = 144
            End Select

            ' Each entry is drawn, blank ones included. From colWhy 20 and rowWhy 132, the first
            ' tag goes at (20, 132) and its answer at (20, 152). The next tag then starts at (40,
            ' 192).
            For Each itm As String In lista
                NormalBox2(xlWorkSheet, colWhy, rowWhy, 50, 20, " Why ?", 1, "", 155, "")
                rowWhy = rowWhy + 20
                NormalBox3(xlWorkSheet, colWhy, rowWhy, 300, 35, itm, clr, clg, clb, 14)
                ' After five entries colWhy has moved 100 points right, for example from 20 to
                ' 120.
                colWhy = colWhy + 20
                rowWhy = rowWhy + 40
            Next
            ' The next chain starts 250 points further right, at 370 in that example, and back at
            ' the top row.
            colWhy = colWhy + 250
            rowWhy = 2
        End If

    End Sub

End Module
