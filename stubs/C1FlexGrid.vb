' Stand-in for the ComponentOne FlexGrid control (C1.Win.C1FlexGrid), which can't be had here. A
' small Windows Forms grid with only the members that the wizard's forms call: it paints the visible
' rows and columns with their merged ranges and styles, raises OwnerDrawCell for each cell while
' DrawMode is OwnerDraw, moves its current cell by click or arrow keys, and edits a cell whose column
' has a ComboList through a drop-down of those items. It does not scroll.

Namespace Global.C1.Win.C1FlexGrid

    Public Enum TextAlignEnum
        LeftCenter = 1
        CenterCenter = 4
    End Enum

    Public Enum HighLightEnum
        Never = 0
        Always = 1
    End Enum

    Public Enum SelectionModeEnum
        Cell = 1
        ListBox = 7
    End Enum

    Public Enum DrawModeEnum
        Normal = 0
        OwnerDraw = 1
    End Enum

    Public Enum AllowMergingEnum
        None = 0
        Custom = 6
    End Enum

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Private mRow As Integer = -1
        Private mCol As Integer = -1
        Private mSyncingEditor As Boolean
        Private WithEvents mEditor As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Visible = False}

        Public Event RowColChange As EventHandler
        Public Event AfterEdit As EventHandler(Of RowColEventArgs)
        Public Event OwnerDrawCell As EventHandler(Of OwnerDrawCellEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            Rows = New RowCollection(Me)
            Cols = New ColumnCollection(Me)
            Styles = New CellStyleCollection()
            Controls.Add(mEditor)
        End Sub

        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum
        ''' <summary>
        ''' StyleInfo is only stored and nothing here reads it, whereas the real grid builds its
        ''' styles from this text.
        ''' </summary>
        Public Property StyleInfo As String = ""
        Public Property ExtendLastCol As Boolean
        Public Property HighLight As HighLightEnum = HighLightEnum.Always
        Public Property SelectionMode As SelectionModeEnum = SelectionModeEnum.Cell
        Public Property DrawMode As DrawModeEnum
        Public Property AllowMerging As AllowMergingEnum
        Public Property AllowEditing As Boolean = True
        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Styles As CellStyleCollection
        Public ReadOnly Property MergedRanges As New List(Of CellRange)

        ' "Count,Fixed,…,DefaultWidth,Columns:" as the designer writes it.
        Public WriteOnly Property ColumnInfo As String
            Set(ByVal value As String)
                ' Only the column count and, if present, the default width are read from this
                ' string. Other settings in the designer's text are dropped, whereas the real grid
                ' applies them.
                Dim sParts() As String = value.Split(","c)
                Cols.Count = CInt(sParts(0))
                If sParts.Length > 5 Then Cols.DefaultSize = CInt(sParts(5))
            End Set
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Dim vValue As Object = Nothing
                Rows(row).Values.TryGetValue(col, vValue)
                Return vValue
            End Get
            Set(ByVal value As Object)
                Rows(row).Values(col) = value
                If row = mRow AndAlso col = mCol Then UpdateEditor()
                Invalidate()
            End Set
        End Property

        ' Setting Row or Col moves the current cell, as a click does.
        Public Property Row As Integer
            Get
                Return mRow
            End Get
            Set(ByVal value As Integer)
                SelectCell(value, mCol)
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return mCol
            End Get
            Set(ByVal value As Integer)
                SelectCell(mRow, value)
            End Set
        End Property

        Public Function GetCellRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            Return New CellRange(Me, row, col, row, col)
        End Function

        Public Function GetCellRange(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As CellRange
            Return New CellRange(Me, row1, col1, row2, col2)
        End Function

        ' Adds a row holding the text in its first column.
        Public Sub AddItem(ByVal item As String)
            Rows.Count += 1
            Me.Item(Rows.Count - 1, 0) = item
        End Sub

        ' Widens the column to its longest text.
        Public Sub AutoSizeCol(ByVal col As Integer)
            Dim iWidth As Integer = 0
            For r As Integer = 0 To Rows.Count - 1
                iWidth = Math.Max(iWidth, TextRenderer.MeasureText(CStr(If(Me.Item(r, col), "")), Font).Width + 6)
            Next
            Cols(col).Width = iWidth
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Sub SelectCell(ByVal row As Integer, ByVal col As Integer)
            If row = mRow AndAlso col = mCol Then Return
            mRow = row
            mCol = col
            Invalidate()
            RaiseEvent RowColChange(Me, EventArgs.Empty)
            UpdateEditor()
        End Sub

        ' The current cell shows the drop-down of its column's ComboList while editing is allowed.
        Private Sub UpdateEditor()
            Dim bounds As Rectangle = CellBounds(mRow, mCol)
            ' A cell can be edited only through its column's drop-down, so a column without a
            ' ComboList can't be edited here at all, unlike the real grid, which opens a text box
            ' for such a cell.
            If Not AllowEditing OrElse mRow < Rows.Fixed OrElse mCol < 0 OrElse mCol >= Cols.Count _
                    OrElse Cols(mCol).ComboList.Length = 0 OrElse bounds.IsEmpty Then
                mEditor.Visible = False
                Return
            End If
            mSyncingEditor = True
            mEditor.Items.Clear()
            mEditor.Items.AddRange(Cols(mCol).ComboList.Split("|"c))
            mEditor.SelectedItem = CStr(If(Me.Item(mRow, mCol), ""))
            mEditor.Bounds = bounds
            mEditor.Visible = True
            mSyncingEditor = False
        End Sub

        Private Sub mEditor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mEditor.SelectedIndexChanged
            If mSyncingEditor OrElse mEditor.SelectedIndex < 0 Then Return
            Me.Item(mRow, mCol) = mEditor.SelectedItem
            RaiseEvent AfterEdit(Me, New RowColEventArgs(mRow, mCol))
        End Sub

        ' Left edge of each column and top edge of each row; a hidden one is Nothing.
        Private Function ColLefts() As Integer?()
            Dim iLefts(Cols.Count) As Integer?
            Dim x As Integer = 1
            Dim iLast As Integer = -1
            For c As Integer = 0 To Cols.Count - 1
                If Cols(c).Visible AndAlso Cols(c).WidthDisplay > 0 Then
                    iLefts(c) = x
                    x += Cols(c).WidthDisplay
                    iLast = c
                End If
            Next
            iLefts(Cols.Count) = If(ExtendLastCol AndAlso iLast >= 0, Math.Max(x, ClientSize.Width - 1), x)
            Return iLefts
        End Function

        Private Function RowTops() As Integer?()
            Dim iTops(Rows.Count) As Integer?
            Dim y As Integer = 1
            For r As Integer = 0 To Rows.Count - 1
                If Rows(r).Visible Then
                    iTops(r) = y
                    ' Every visible row takes the same height from Rows.DefaultSize, unlike the
                    ' real grid, where each row can have its own Height.
                    y += Rows.DefaultSize
                End If
            Next
            iTops(Rows.Count) = y
            Return iTops
        End Function

        ' Where the shown column or row after i starts: the far edge of i.
        Private Shared Function NextEdge(ByVal iEdges() As Integer?, ByVal i As Integer) As Integer
            For j As Integer = i + 1 To iEdges.Length - 1
                If iEdges(j).HasValue Then Return iEdges(j).Value
            Next
            Return iEdges(i).Value
        End Function

        ' The range that the cell is merged into, or the cell alone.
        Private Function MergedRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            If AllowMerging <> AllowMergingEnum.None Then
                For Each objRange As CellRange In MergedRanges
                    If objRange.Contains(row, col) Then Return objRange
                Next
            End If
            Return GetCellRange(row, col)
        End Function

        ' The bounds of the cell, or of the visible part of its merged range; empty when hidden.
        Private Function CellBounds(ByVal row As Integer, ByVal col As Integer) As Rectangle
            If row < 0 OrElse row >= Rows.Count OrElse col < 0 OrElse col >= Cols.Count Then Return Rectangle.Empty
            Dim objRange As CellRange = MergedRange(row, col)
            Dim iLefts() As Integer? = ColLefts()
            Dim iTops() As Integer? = RowTops()
            Dim rect As Rectangle = Rectangle.Empty
            For r As Integer = objRange.r1 To objRange.r2
                For c As Integer = objRange.c1 To objRange.c2
                    If iTops(r).HasValue AndAlso iLefts(c).HasValue Then
                        Dim cell As Rectangle = Rectangle.FromLTRB(iLefts(c).Value, iTops(r).Value, NextEdge(iLefts, c), NextEdge(iTops, r))
                        rect = If(rect.IsEmpty, cell, Rectangle.Union(rect, cell))
                    End If
                Next
            Next
            Return rect
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            For r As Integer = 0 To Rows.Count - 1
                For c As Integer = 0 To Cols.Count - 1
                    ' A merged range is painted once, from the first of its cells that shows.
                    If Not IsFirstShownCell(MergedRange(r, c), r, c) Then Continue For
                    Dim bounds As Rectangle = CellBounds(r, c)
                    Dim args As New OwnerDrawCellEventArgs(Me, e.Graphics, r, c, bounds)
                    If DrawMode = DrawModeEnum.OwnerDraw Then RaiseEvent OwnerDrawCell(Me, args)
                    If Not args.Handled Then args.DrawCell()
                Next
            Next
            If BorderStyle = Util.BaseControls.BorderStyleEnum.FixedSingle Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
            End If
            MyBase.OnPaint(e)
        End Sub

        Private Function IsFirstShownCell(ByVal objRange As CellRange, ByVal row As Integer, ByVal col As Integer) As Boolean
            For r As Integer = objRange.r1 To objRange.r2
                For c As Integer = objRange.c1 To objRange.c2
                    If Rows(r).Visible AndAlso Cols(c).Visible AndAlso Cols(c).WidthDisplay > 0 Then Return r = row AndAlso c = col
                Next
            Next
            Return False
        End Function

        ' Background in the cell's style, grid lines, and the text of the range's top-left cell.
        Friend Sub PaintCell(ByVal g As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal bounds As Rectangle)
            Dim objRange As CellRange = MergedRange(row, col)
            Dim objStyle As CellStyle = GetCellRange(objRange.r1, objRange.c1).StyleDisplay
            Dim color As Color = If(objStyle.BackColor.IsEmpty, BackColor, objStyle.BackColor)
            If HighLight <> HighLightEnum.Never AndAlso row = mRow AndAlso (col = mCol OrElse SelectionMode = SelectionModeEnum.ListBox) Then color = SystemColors.Highlight
            Using brush As New SolidBrush(color)
                g.FillRectangle(brush, bounds)
            End Using
            g.DrawRectangle(SystemPens.ControlDark, bounds.Left - 1, bounds.Top - 1, bounds.Width, bounds.Height)
            Dim iAlign As TextAlignEnum = If(Rows(objRange.r1).TextAlign, If(Cols(objRange.c1).TextAlign, TextAlignEnum.LeftCenter))
            Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or _
                    If(iAlign = TextAlignEnum.CenterCenter, TextFormatFlags.HorizontalCenter, TextFormatFlags.Left)
            TextRenderer.DrawText(g, CStr(If(Me.Item(objRange.r1, objRange.c1), "")), Font, bounds, _
                    If(Enabled, ForeColor, SystemColors.GrayText), flags)
        End Sub

        ' A click makes the clicked cell current; fixed rows can't be.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            For r As Integer = Rows.Fixed To Rows.Count - 1
                For c As Integer = 0 To Cols.Count - 1
                    If CellBounds(r, c).Contains(e.Location) Then
                        SelectCell(r, c)
                        Return
                    End If
                Next
            Next
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData
                ' Only the four arrow keys are taken for navigation; the real grid also moves the
                ' cell with keys such as Tab, Home, End, PageUp and PageDown.
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ' The arrow keys move the current cell to the next visible row or column.
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Dim iRowStep As Integer = If(e.KeyCode = Keys.Down, 1, If(e.KeyCode = Keys.Up, -1, 0))
            Dim iColStep As Integer = If(e.KeyCode = Keys.Right, 1, If(e.KeyCode = Keys.Left, -1, 0))
            If iRowStep = 0 AndAlso iColStep = 0 Then Return
            Dim r As Integer = mRow
            Dim c As Integer = mCol
            If r < Rows.Fixed OrElse c < 0 Then
                ' With no current cell yet, the first cell below the fixed rows becomes current.
                r = Rows.Fixed
                c = 0
            Else
                Do
                    r += iRowStep
                    c += iColStep
                    If r < Rows.Fixed OrElse r >= Rows.Count OrElse c < 0 OrElse c >= Cols.Count Then Return
                Loop While CellBounds(r, c).IsEmpty
            End If
            SelectCell(r, c)
            e.Handled = True
        End Sub

    End Class

    ' The rows or columns of a grid, as many as Count.
    Public Class GridItems(Of T)
        Private ReadOnly mGrid As C1FlexGrid
        Private ReadOnly mNewItem As Func(Of T)
        Private ReadOnly mItems As New List(Of T)

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal newItem As Func(Of T))
            mGrid = grid
            mNewItem = newItem
        End Sub

        Public Property Count As Integer
            Get
                Return mItems.Count
            End Get
            Set(ByVal value As Integer)
                While mItems.Count < value
                    mItems.Add(mNewItem())
                End While
                mItems.RemoveRange(value, mItems.Count - value)
                mGrid.Invalidate()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return mItems(index)
            End Get
        End Property
    End Class

    Public Class RowCollection
        Inherits GridItems(Of Row)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid, Function() New Row)
        End Sub

        ' Rows 0 to Fixed - 1 are the header rows.
        Public Property Fixed As Integer = 1
        Public Property DefaultSize As Integer = 18
    End Class

    Public Class Row
        Friend ReadOnly Values As New Dictionary(Of Integer, Object)
        Friend ReadOnly CellStyles As New Dictionary(Of Integer, CellStyle)
        Public Property TextAlign As TextAlignEnum?
        Public Property UserData As Object
        Public Property Visible As Boolean = True
    End Class

    Public Class ColumnCollection
        Inherits GridItems(Of Column)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid, Function() New Column(grid))
        End Sub

        Friend Property DefaultSize As Integer = 90
    End Class

    Public Class Column
        Private ReadOnly mGrid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid)
            mGrid = grid
        End Sub

        Public Property TextAlign As TextAlignEnum?
        ' -1 takes the grid's default width.
        Public Property Width As Integer = -1
        Public Property Visible As Boolean = True
        ' The items of the cell's drop-down, "A|B|C".
        Public Property ComboList As String = ""

        Friend ReadOnly Property WidthDisplay As Integer
            Get
                Return If(Width < 0, mGrid.Cols.DefaultSize, Width)
            End Get
        End Property
    End Class

    Public Class CellStyle
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property BackColor As Color
    End Class

    Public Class CellStyleCollection
        Private ReadOnly mStyles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New()
            Add("Normal", Nothing)
            Add("Fixed", Nothing).BackColor = SystemColors.Control
        End Sub

        Public ReadOnly Property Normal As CellStyle
            Get
                Return mStyles("Normal")
            End Get
        End Property

        Friend ReadOnly Property Fixed As CellStyle
            Get
                Return mStyles("Fixed")
            End Get
        End Property

        ' A new style that starts with the settings of basedOn.
        Public Function Add(ByVal name As String, ByVal basedOn As CellStyle) As CellStyle
            ' Only BackColor is copied from basedOn, and only once, when the style is made; a real
            ' style based on another inherits all of its settings.
            Dim objStyle As New CellStyle(name)
            If basedOn IsNot Nothing Then objStyle.BackColor = basedOn.BackColor
            mStyles(name) = objStyle
            Return objStyle
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Return mStyles(name)
            End Get
        End Property
    End Class

    Public Class CellRange
        Private ReadOnly mGrid As C1FlexGrid
        Public ReadOnly r1, c1, r2, c2 As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            mGrid = grid
            r1 = Math.Min(row1, row2) : r2 = Math.Max(row1, row2)
            c1 = Math.Min(col1, col2) : c2 = Math.Max(col1, col2)
        End Sub

        Friend Function Contains(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return row >= r1 AndAlso row <= r2 AndAlso col >= c1 AndAlso col <= c2
        End Function

        ' The style set on the range's cells.
        Public Property Style As CellStyle
            Get
                Dim objStyle As CellStyle = Nothing
                mGrid.Rows(r1).CellStyles.TryGetValue(c1, objStyle)
                Return objStyle
            End Get
            Set(ByVal value As CellStyle)
                For r As Integer = r1 To r2
                    For c As Integer = c1 To c2
                        mGrid.Rows(r).CellStyles(c) = value
                    Next
                Next
                mGrid.Invalidate()
            End Set
        End Property

        ' The style that the top-left cell shows: its own, else Fixed or Normal.
        Public ReadOnly Property StyleDisplay As CellStyle
            Get
                Return If(Style, If(r1 < mGrid.Rows.Fixed, mGrid.Styles.Fixed, mGrid.Styles.Normal))
            End Get
        End Property
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs

        Private ReadOnly mGrid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal graphics As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal bounds As Rectangle)
            mGrid = grid
            Me.Graphics = graphics
            Me.Row = row
            Me.Col = col
            Me.Bounds = bounds
        End Sub

        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Bounds As Rectangle
        ' Set when the handler has painted the cell itself.
        Public Property Handled As Boolean

        ' Paints the cell as the grid would.
        Public Sub DrawCell()
            mGrid.PaintCell(Graphics, Row, Col, Bounds)
        End Sub
    End Class

End Namespace

Namespace Global.C1.Win.C1FlexGrid.Util.BaseControls

    Public Enum BorderStyleEnum
        None = 0
        FixedSingle = 2
    End Enum

End Namespace
