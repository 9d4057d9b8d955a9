' Stand-in for Microsoft Excel's interop assembly (Microsoft.Office.Interop.Excel and
' Microsoft.Office.Core), which no package serves. Excel is a host program and is not rebuilt:
' this holds only the types, members and enum values ExcelExport.vb uses, so that ExportXls runs to
' its end. Chained members hand back stand-in objects, what is set is kept, and nothing is drawn.

Namespace Microsoft.Office.Core
    Public Enum MsoAutoShapeType
        msoShapeFlowchartMultidocument
        msoShapeCube
        msoShapeSnip1Rectangle
        msoShapeChevron
    End Enum
    Public Enum MsoBackgroundStyleIndex
        msoBackgroundStylePreset1
    End Enum
    Public Enum MsoGradientStyle
        msoGradientDiagonalDown
    End Enum
    Public Enum MsoTriState
        msoTrue
    End Enum
    Public Enum MsoPresetExtrusionDirection
        msoExtrusionTopRight
    End Enum
    Public Enum MsoPresetLightingDirection
        msoLightingRight
    End Enum
    Public Enum MsoArrowheadStyle
        msoArrowheadStealth
    End Enum
    Public Enum MsoLineStyle
        msoLineThickThin
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlHAlign
        xlHAlignCenter
        xlHAlignLeft
    End Enum
    Public Enum XlVAlign
        xlVAlignCenter
    End Enum
    Public Enum XlPattern
        xlPatternRectangularGradient
    End Enum
    Public Enum XlLineStyle
        xlContinuous
        xlDouble
        xlLineStyleNone
    End Enum
    Public Enum XlBorderWeight
        xlHairline
        xlThick
    End Enum
    Public Enum XlColorIndex
        xlColorIndexAutomatic
    End Enum
    Public Enum XlBordersIndex
        xlEdgeBottom
        xlEdgeTop
        xlEdgeLeft
        xlEdgeRight
    End Enum
    Public Enum XlWindowState
        xlMaximized
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean
        Public Property Visible As Boolean
        Public Property WindowState As XlWindowState
        Public Property ActiveWindow As New Window
        Public Property Workbooks As New Workbooks
    End Class

    Public Class Window
        Public Property Zoom As Object
        Public Property DisplayGridlines As Boolean
        Public Property DisplayHeadings As Boolean
        Public Property DisplayFormulas As Boolean
    End Class

    Public Class Workbooks
        Public Function Add() As Workbook
            Return New Workbook
        End Function
    End Class

    Public Class Workbook
        Public Property Sheets As New Sheets
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property
    End Class

    ''' <summary>A new workbook starts with one sheet; Item is 1-based, as in Excel.</summary>
    Public Class Sheets
        Private ReadOnly List As New List(Of Worksheet) From {New Worksheet}
        Public Function Add() As Object
            Dim sheet As New Worksheet
            List.Add(sheet)
            Return sheet
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Object) As Object
            Get
                ' Only a number works here: Excel also takes a sheet's name, but CInt fails on
                ' one.
                Return List(CInt(index) - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly Sheet As New Range
        ''' <summary>
        ''' Starts as Nothing here; Excel names every new sheet itself.
        ''' </summary>
        Public Property Name As String
        Public Property Shapes As New Shapes
        ''' <summary>
        ''' Does nothing here; in Excel it makes this sheet the active one.
        ''' </summary>
        Public Sub Activate()
        End Sub
        Public ReadOnly Property Range(address As Object) As Range
            Get
                Return Sheet.Item(address)
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Return Sheet
            End Get
        End Property
        ''' <summary>
        ''' Columns, Rows and Cells hand back one shared range, so Columns(1), Rows(1) and Cells(1)
        ''' are the same object here, while in Excel they are column A, row 1 and cell A1.
        ''' </summary>
        Public ReadOnly Property Columns As Range
            Get
                Return Sheet
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return Sheet
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A range of the sheet. Item hands back the range at an address or cell, kept by that key, so
    ''' a value written to a cell is there when it is read again.
    ''' </summary>
    Public Class Range
        Private ReadOnly Parts As New Dictionary(Of String, Range)
        Public Property Value As Object
        Public Property Font As New Font
        Public Property Interior As New Interior
        Public Property Borders As New Borders
        Public Property WrapText As Boolean
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property ColumnWidth As Double
        Public Property RowHeight As Double
        Public Property Left As Double
        Public Property Top As Double
        Public Property Width As Double
        Public Property Height As Double
        Default Public Property Item(rowIndex As Object, Optional columnIndex As Object = Nothing) As Object
            Get
                ' Keyed by the text of the arguments, so Range("A1") and Cells(1, 1) are different
                ' objects here though Excel gives the same cell, and a value set on a multi-cell
                ' range stays on that one object instead of reaching its cells.
                Dim key As String = rowIndex & "," & columnIndex
                If Not Parts.ContainsKey(key) Then Parts(key) = New Range
                Return Parts(key)
            End Get
            Set(value As Object)
                CType(Item(rowIndex, columnIndex), Range).Value = value
            End Set
        End Property
        ''' <summary>
        ''' Merge and BorderAround do nothing here; Excel merges the cells and draws the outline.
        ''' </summary>
        Public Sub Merge()
        End Sub
        Public Sub BorderAround(lineStyle As XlLineStyle, weight As XlBorderWeight, colorIndex As XlColorIndex)
        End Sub
    End Class

    Public Class Font
        Public Property Name As String
        Public Property Size As Double
        Public Property Color As Object
    End Class

    Public Class Interior
        Public Property Pattern As XlPattern
        Public Property Color As Object
        Public Property Gradient As New Gradient
    End Class

    Public Class Gradient
        Public Property RectangleLeft As Double
        Public Property RectangleTop As Double
        Public Property ColorStops As New ColorStops
    End Class

    Public Class ColorStops
        Public ReadOnly Property Items As New List(Of ColorStop)
        Public Sub Clear()
            Items.Clear()
        End Sub
        Public Function Add(position As Double) As ColorStop
            Dim stp As New ColorStop With {.Position = position}
            Items.Add(stp)
            Return stp
        End Function
    End Class

    Public Class ColorStop
        Public Property Position As Double
        Public Property Color As Object
    End Class

    Public Class Borders
        Private ReadOnly Edges As New Dictionary(Of XlBordersIndex, Border)
        ''' <summary>
        ''' Setting it here touches no edge; in Excel it sets every edge of the range.
        ''' </summary>
        Public Property LineStyle As Object
        Default Public ReadOnly Property Item(index As XlBordersIndex) As Border
            Get
                If Not Edges.ContainsKey(index) Then Edges(index) = New Border
                Return Edges(index)
            End Get
        End Property
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property Color As Object
    End Class

    Public Class Shapes
        Public ReadOnly Property Items As New List(Of Shape)
        Public Function AddShape(type As Microsoft.Office.Core.MsoAutoShapeType, left As Single, top As Single, width As Single, height As Single) As Shape
            Dim shp As New Shape With {.Type = type, .Left = left, .Top = top, .Width = width, .Height = height}
            Items.Add(shp)
            Return shp
        End Function
        Public Function AddLine(beginX As Single, beginY As Single, endX As Single, endY As Single) As Shape
            Dim shp As New Shape With {.Left = beginX, .Top = beginY, .Width = endX - beginX, .Height = endY - beginY}
            Items.Add(shp)
            Return shp
        End Function
    End Class

    Public Class Shape
        Public Property Type As Microsoft.Office.Core.MsoAutoShapeType
        Public Property Name As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property BackgroundStyle As Microsoft.Office.Core.MsoBackgroundStyleIndex
        Public Property TextFrame As New TextFrame
        Public Property Fill As New FillFormat
        Public Property Line As New LineFormat
        Public Property ThreeD As New ThreeDFormat
    End Class

    Public Class TextFrame
        Private ReadOnly Text As New Characters
        Public Property HorizontalAlignment As XlHAlign
        Public Property VerticalAlignment As XlVAlign
        Public Property MarginBottom As Single
        Public Property MarginLeft As Single
        Public Property MarginTop As Single
        Public Property MarginRight As Single
        Public Function Characters() As Characters
            Return Text
        End Function
    End Class

    Public Class Characters
        Public Property Text As String
        Public Property Font As New Font
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class FillFormat
        Public Property ForeColor As New ColorFormat
        Public Property GradientStyle As Microsoft.Office.Core.MsoGradientStyle
        Public Property GradientVariant As Integer
        Public Sub TwoColorGradient(style As Microsoft.Office.Core.MsoGradientStyle, variantIndex As Integer)
            GradientStyle = style
            GradientVariant = variantIndex
        End Sub
    End Class

    Public Class LineFormat
        Public Property ForeColor As New ColorFormat
        Public Property Weight As Single
        Public Property EndArrowheadStyle As Microsoft.Office.Core.MsoArrowheadStyle
        Public Property Style As Microsoft.Office.Core.MsoLineStyle
    End Class

    Public Class ThreeDFormat
        Public Property Visible As Microsoft.Office.Core.MsoTriState
        Public Property Depth As Single
        Public Property ExtrusionColor As New ColorFormat
        Public Property ExtrusionDirection As Microsoft.Office.Core.MsoPresetExtrusionDirection
        Public Property PresetLightingDirection As Microsoft.Office.Core.MsoPresetLightingDirection
        Public Sub SetExtrusionDirection(direction As Microsoft.Office.Core.MsoPresetExtrusionDirection)
            ExtrusionDirection = direction
        End Sub
    End Class
End Namespace
