' Stand-in for the FarPoint Spread grid: an FpSpread control that shows its active sheet (a header
' row, then the rows' text, the active row highlighted), makes a clicked row active and raises
' CellClick and CellDoubleClick. The style, skin, header, footer and filter-bar settings that
' LoginCompany's designer code sets are kept as plain values.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace FarPoint.Win
    ''' <summary>
    ''' SheetView keeps each row's text as a string array sized by ColumnCount. FpSpread paints and
    ''' hit-tests its active sheet from the column widths, the height of column header row 0 and a
    ''' fixed row height, so OnPaint and CellAt must agree on those values. A sheet repaints its
    ''' control on RowCount or SetText once Sheets.AddRange has given it an Owner.
    ''' </summary>
    Public Enum VisualStyles
        Auto
        [On]
        Off
    End Enum
End Namespace

Namespace FarPoint.Win.Spread.Model
    Public Enum ReferenceStyle
        A1
        R1C1
    End Enum
    Public Enum SelectionPolicy
        [Single]
        Range
        MultiRange
    End Enum
    Public Enum SelectionUnit
        Cell
        Row
        Column
    End Enum
End Namespace

Namespace FarPoint.Win.Spread
    Public Enum OperationMode
        Normal
        [ReadOnly]
        RowMode
        SingleSelect
        MultiSelect
        ExtendedSelect
    End Enum
    Public Enum GridLines
        None
        Horizontal
        Vertical
        Both
    End Enum
    Public Enum ScrollBarPolicy
        AsNeeded
        Never
        Always
    End Enum

    Public Class StyleInfo
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Parent As String
        Public Property VisualStyles As FarPoint.Win.VisualStyles
    End Class

    Public Class Column
        Public Property Label As String = ""
        Public Property Width As Single = 60.0!
        Public Property Resizable As Boolean = True
        Public Property VisualStyles As FarPoint.Win.VisualStyles
    End Class

    Public Class Row
        Public Property Height As Single = 20.0!
        Public Property VisualStyles As FarPoint.Win.VisualStyles
    End Class

    ''' <summary>A sheet's columns or rows: the default one, and each made when first asked for.</summary>
    Public Class Items(Of T As New)
        Private ReadOnly list As New List(Of T)
        Public ReadOnly Property [Default] As New T
        Public Function [Get](index As Integer) As T
            While list.Count <= index
                list.Add(New T)
            End While
            Return list(index)
        End Function
    End Class

    ''' <summary>A header, footer or filter bar of a sheet.</summary>
    Public Class SheetPart
        Public Sub New(columns As Items(Of Column))
            Me.Columns = columns
        End Sub
        Public ReadOnly Property Columns As Items(Of Column)
        Public ReadOnly Property Rows As New Items(Of Row)
        Public ReadOnly Property DefaultStyle As New StyleInfo
        Public Property ColumnCount As Integer
    End Class

    Public Class SheetSkin
        Public Sub New(name As String, ParamArray settings() As Object)
            Me.Name = name
            Me.Settings = settings
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Settings As Object()
    End Class

    Public Class SheetView
        Implements ISupportInitialize

        Private cells As New List(Of String())
        Private columnTotal As Integer = 1

        Public Sub New()
            ColumnHeader = New SheetPart(Columns)
        End Sub

        Public Property SheetName As String
        Public Property ReferenceStyle As FarPoint.Win.Spread.Model.ReferenceStyle
        Public Property ActiveSkin As SheetSkin
        Public Property GrayAreaBackColor As Color
        Public Property OperationMode As OperationMode
        Public Property SelectionPolicy As FarPoint.Win.Spread.Model.SelectionPolicy
        Public Property SelectionUnit As FarPoint.Win.Spread.Model.SelectionUnit
        Public Property ActiveRowIndex As Integer = -1
        Public Property ActiveColumnIndex As Integer = -1
        Public ReadOnly Property Columns As New Items(Of Column)
        Public ReadOnly Property ColumnHeader As SheetPart
        Public ReadOnly Property RowHeader As New SheetPart(New Items(Of Column))
        Public ReadOnly Property ColumnFooter As New SheetPart(New Items(Of Column))
        Public ReadOnly Property FilterBar As New SheetPart(New Items(Of Column))
        Public ReadOnly Property DefaultStyle As New StyleInfo
        Public ReadOnly Property ColumnFooterSheetCornerStyle As New StyleInfo
        Public ReadOnly Property FilterBarHeaderStyle As New StyleInfo
        Public ReadOnly Property SheetCornerStyle As New StyleInfo
        Friend Owner As Control

        Public Sub Reset()
            cells.Clear()
            ActiveRowIndex = -1
            ActiveColumnIndex = -1
        End Sub

        Public Property ColumnCount As Integer
            Get
                Return columnTotal
            End Get
            Set(value As Integer)
                columnTotal = value
                For i As Integer = 0 To cells.Count - 1
                    ReDim Preserve cells(i)(value - 1)
                Next
            End Set
        End Property

        ''' <summary>Growing adds empty rows; 0 clears them.</summary>
        Public Property RowCount As Integer
            Get
                Return cells.Count
            End Get
            Set(value As Integer)
                While cells.Count < value
                    cells.Add(New String(columnTotal - 1) {})
                End While
                If cells.Count > value Then cells.RemoveRange(value, cells.Count - value)
                If ActiveRowIndex >= value Then ActiveRowIndex = -1
                Owner?.Invalidate()
            End Set
        End Property

        Public Sub SetText(row As Integer, column As Integer, value As String)
            cells(row)(column) = value
            Owner?.Invalidate()
        End Sub

        Public Function GetText(row As Integer, column As Integer) As String
            Return If(cells(row)(column), "")
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SheetViewCollection
        Inherits List(Of SheetView)
        Private ReadOnly owner As Control
        Friend Sub New(owner As Control)
            Me.owner = owner
        End Sub
        Public Overloads Sub AddRange(sheets As SheetView())
            For Each sheet As SheetView In sheets
                sheet.Owner = owner
            Next
            MyBase.AddRange(sheets)
        End Sub
    End Class

    Public Class CellClickEventArgs
        Inherits EventArgs
        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
    End Class

    Public Class FpSpread
        Inherits Control
        Implements ISupportInitialize

        Public Event CellClick As EventHandler(Of CellClickEventArgs)
        Public Event CellDoubleClick As EventHandler(Of CellClickEventArgs)

        Public Sub New()
            Sheets = New SheetViewCollection(Me)
            DoubleBuffered = True
            BackColor = SystemColors.Window
        End Sub

        Public ReadOnly Property Sheets As SheetViewCollection
        Public Property HorizontalScrollBarPolicy As ScrollBarPolicy

        ''' <summary>
        ''' This stub gives the first sheet whatever sheet is meant to be active, whereas the
        ''' FarPoint control returns the sheet at its ActiveSheetIndex.
        ''' </summary>
        Public ReadOnly Property ActiveSheet As SheetView
            Get
                Return Sheets(0)
            End Get
        End Property

        Private ReadOnly Property HeaderHeight As Integer
            Get
                Return CInt(ActiveSheet.ColumnHeader.Rows.Get(0).Height)
            End Get
        End Property

        ''' <summary>
        ''' Rows are drawn and hit-tested at this fixed height and ignore any Row.Height the sheet
        ''' holds, whereas the FarPoint control sizes each row by its own height.
        ''' </summary>
        Private Const RowHeight As Integer = 20

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim sheet As SheetView = ActiveSheet
            Dim header As StyleInfo = sheet.ColumnHeader.DefaultStyle
            Dim x As Integer = 0
            For c As Integer = 0 To sheet.ColumnCount - 1
                Dim column As Column = sheet.Columns.Get(c)
                Dim box As New Rectangle(x, 0, CInt(column.Width), HeaderHeight)
                Using back As New SolidBrush(If(header.BackColor.IsEmpty, SystemColors.Control, header.BackColor))
                    e.Graphics.FillRectangle(back, box)
                End Using
                TextRenderer.DrawText(e.Graphics, column.Label, Font, box, If(header.ForeColor.IsEmpty, ForeColor, header.ForeColor))
                For r As Integer = 0 To sheet.RowCount - 1
                    Dim cell As New Rectangle(x, HeaderHeight + r * RowHeight, CInt(column.Width), RowHeight)
                    If r = sheet.ActiveRowIndex Then e.Graphics.FillRectangle(SystemBrushes.Highlight, cell)
                    e.Graphics.DrawRectangle(Pens.LightGray, cell)
                    TextRenderer.DrawText(e.Graphics, sheet.GetText(r, c), Font, cell,
                                          If(r = sheet.ActiveRowIndex, SystemColors.HighlightText, ForeColor), TextFormatFlags.VerticalCenter)
                Next
                x += CInt(column.Width)
            Next
        End Sub

        ''' <summary>The cell under the point, or Nothing past the rows and columns.</summary>
        Private Function CellAt(location As Point) As CellClickEventArgs
            Dim row As Integer = If(location.Y < HeaderHeight, -1, (location.Y - HeaderHeight) \ RowHeight)
            Dim x As Integer = 0
            For c As Integer = 0 To ActiveSheet.ColumnCount - 1
                x += CInt(ActiveSheet.Columns.Get(c).Width)
                If location.X < x AndAlso row >= 0 AndAlso row < ActiveSheet.RowCount Then Return New CellClickEventArgs(row, c)
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim cell As CellClickEventArgs = CellAt(e.Location)
            If cell Is Nothing Then Return
            ActiveSheet.ActiveRowIndex = cell.Row
            ActiveSheet.ActiveColumnIndex = cell.Column
            Invalidate()
            RaiseEvent CellClick(Me, cell)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim cell As CellClickEventArgs = CellAt(e.Location)
            If cell IsNot Nothing Then RaiseEvent CellDoubleClick(Me, cell)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
