' Stand-in for the Excel interop assembly (Microsoft.Office.Interop.Excel). Excel is a host program
' that is not here, so this is a plain in-memory worksheet: a Worksheet holds cell values and merged
' areas, and a Range is a rectangle of it with the members that the program reads (Cells, Rows,
' Columns, Value, MergeCells, MergeArea, Parent; 1-based like Excel).

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet

        Friend ReadOnly Values As New Dictionary(Of (Row As Integer, Col As Integer), Object)
        Friend ReadOnly MergedAreas As New List(Of Range)

        ''' <summary>The rectangle spanned by two cells (or ranges).</summary>
        Public Function Range(cell1 As Object, cell2 As Object) As Range
            Dim a = DirectCast(cell1, Range), b = DirectCast(If(cell2, cell1), Range)
            Dim top = Math.Min(a.Row, b.Row), left = Math.Min(a.Column, b.Column)
            Dim bottom = Math.Max(a.Row + a.RowCount - 1, b.Row + b.RowCount - 1)
            Dim right = Math.Max(a.Column + a.ColumnCount - 1, b.Column + b.ColumnCount - 1)
            Return New Range(Me, top, left, bottom - top + 1, right - left + 1)
        End Function

    End Class

    Public Class Range
        Implements IEnumerable

        Private Enum Kind
            Cells
            Rows
            Columns
        End Enum

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _kind As Kind
        Friend ReadOnly Row As Integer, Column As Integer, RowCount As Integer, ColumnCount As Integer

        Public Sub New(sheet As Worksheet, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            Me.New(sheet, row, column, rowCount, columnCount, Kind.Cells)
        End Sub

        Private Sub New(sheet As Worksheet, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer, kind As Kind)
            If sheet Is Nothing Then Throw New ArgumentNullException(NameOf(sheet))
            If row < 1 OrElse column < 1 OrElse rowCount < 1 OrElse columnCount < 1 Then Throw New ArgumentOutOfRangeException(NameOf(row))
            _sheet = sheet
            Me.Row = row : Me.Column = column : Me.RowCount = rowCount : Me.ColumnCount = columnCount
            _kind = kind
        End Sub

        ''' <summary>The worksheet.</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return _sheet
            End Get
        End Property

        ''' <summary>The cell at (row, column), counted from the range's top-left cell.</summary>
        Default Public ReadOnly Property Item(rowIndex As Object, columnIndex As Object) As Object
            Get
                Return New Range(_sheet, Row + CInt(rowIndex) - 1, Column + CInt(columnIndex) - 1, 1, 1)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(_sheet, Row, Column, RowCount, ColumnCount, Kind.Cells)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(_sheet, Row, Column, RowCount, ColumnCount, Kind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(_sheet, Row, Column, RowCount, ColumnCount, Kind.Columns)
            End Get
        End Property

        ''' <summary>Number of cells, rows or columns, as the range was taken.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case _kind
                    Case Kind.Rows : Return RowCount
                    Case Kind.Columns : Return ColumnCount
                    Case Else : Return RowCount * ColumnCount
                End Select
            End Get
        End Property

        ''' <summary>A cell's value; for several cells a 1-based two-dimensional array. Setting fills every cell.</summary>
        Public Property Value As Object
            Get
                If RowCount = 1 AndAlso ColumnCount = 1 Then Return CellValue(Row, Column)
                Dim arr = Array.CreateInstance(GetType(Object), {RowCount, ColumnCount}, {1, 1})
                For r = 1 To RowCount
                    For c = 1 To ColumnCount
                        arr.SetValue(CellValue(Row + r - 1, Column + c - 1), r, c)
                    Next
                Next
                Return arr
            End Get
            Set(value As Object)
                For r = Row To Row + RowCount - 1
                    For c = Column To Column + ColumnCount - 1
                        _sheet.Values((r, c)) = value
                    Next
                Next
            End Set
        End Property

        ''' <summary>True when every cell of the range lies in a merged area.</summary>
        Public ReadOnly Property MergeCells As Object
            Get
                For r = Row To Row + RowCount - 1
                    For c = Column To Column + ColumnCount - 1
                        If AreaOf(r, c) Is Nothing Then Return False
                    Next
                Next
                Return True
            End Get
        End Property

        ''' <summary>The merged area holding the top-left cell, or that cell alone.</summary>
        Public ReadOnly Property MergeArea As Range
            Get
                Return If(AreaOf(Row, Column), New Range(_sheet, Row, Column, 1, 1))
            End Get
        End Property

        ''' <summary>Merges the range into one area; its value is the top-left cell's.</summary>
        Public Sub Merge()
            If _sheet.MergedAreas.Any(Function(a) a.Overlaps(Me)) Then Throw New InvalidOperationException("The range overlaps a merged area.")
            _sheet.MergedAreas.Add(New Range(_sheet, Row, Column, RowCount, ColumnCount))
        End Sub

        Private Function CellValue(r As Integer, c As Integer) As Object
            ' A merged area keeps its value in its top-left cell; the other cells are empty.
            Dim v As Object = Nothing
            _sheet.Values.TryGetValue((r, c), v)
            Dim area = AreaOf(r, c)
            If area IsNot Nothing AndAlso (area.Row <> r OrElse area.Column <> c) Then Return Nothing
            Return v
        End Function

        Private Function AreaOf(r As Integer, c As Integer) As Range
            Return _sheet.MergedAreas.FirstOrDefault(Function(a) r >= a.Row AndAlso r < a.Row + a.RowCount AndAlso c >= a.Column AndAlso c < a.Column + a.ColumnCount)
        End Function

        Private Function Overlaps(other As Range) As Boolean
            Return Row < other.Row + other.RowCount AndAlso other.Row < Row + RowCount AndAlso
                   Column < other.Column + other.ColumnCount AndAlso other.Column < Column + ColumnCount
        End Function

        ''' <summary>The cells row by row, or the rows, or the columns, as the range was taken.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim parts As New List(Of Range)
            Select Case _kind
                Case Kind.Rows
                    For r = Row To Row + RowCount - 1
                        parts.Add(New Range(_sheet, r, Column, 1, ColumnCount))
                    Next
                Case Kind.Columns
                    For c = Column To Column + ColumnCount - 1
                        parts.Add(New Range(_sheet, Row, c, RowCount, 1))
                    Next
                Case Else
                    For r = Row To Row + RowCount - 1
                        For c = Column To Column + ColumnCount - 1
                            parts.Add(New Range(_sheet, r, c, 1, 1))
                        Next
                    Next
            End Select
            Return parts.GetEnumerator()
        End Function

    End Class

End Namespace
