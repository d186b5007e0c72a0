' Stands in for Microsoft Excel, which the forms drive through COM (Microsoft.Office.Interop.Excel)
' and which these machines don't have. It holds only the types and members that the forms call and
' reads .xls and .xlsx workbooks for real through ExcelDataReader. Like Excel, UsedRange spans the
' first to the last non-empty cell, Cells(row, column) counts from the range's top-left cell, and
' Value2 gives a Double for a number or a date (its serial number), a String for text, a Boolean
' for TRUE/FALSE and Nothing for an empty cell.
Imports System.Collections.Generic
Imports System.IO
Imports ExcelDataReader

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>Reads the whole workbook; a file that can't be read throws, as Excel does.</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook
            Using stream As FileStream = File.Open(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Do
                        Dim cells As New Dictionary(Of Integer, Object())
                        While reader.Read()
                            Dim values(reader.FieldCount - 1) As Object
                            For c As Integer = 0 To reader.FieldCount - 1
                                values(c) = ToValue2(reader.GetValue(c))
                            Next
                            cells(reader.Depth) = values
                        End While
                        book.Worksheets.Add(New Worksheet(cells))
                    Loop While reader.NextResult()
                End Using
            End Using
            Return book
        End Function

        Private Shared Function ToValue2(ByVal value As Object) As Object
            If TypeOf value Is DateTime Then Return CType(value, DateTime).ToOADate()
            If TypeOf value Is TimeSpan Then Return CType(value, TimeSpan).TotalDays
            If TypeOf value Is String OrElse TypeOf value Is Boolean OrElse value Is Nothing Then Return value
            Return Convert.ToDouble(value)
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Worksheets As New List(Of Worksheet)

        ''' <summary>Sheets(1) is the first sheet.</summary>
        Public ReadOnly Property Sheets(ByVal Index As Integer) As Worksheet
            Get
                Return Worksheets(Index - 1)
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

    Public Class _Worksheet
        ' Cell values by 0-based row, then 0-based column.
        Private ReadOnly Cells As Dictionary(Of Integer, Object())

        Friend Sub New(ByVal cells As Dictionary(Of Integer, Object()))
            Me.Cells = cells
        End Sub

        Public ReadOnly Property UsedRange As Range
            Get
                Dim top As Integer = Integer.MaxValue, left As Integer = Integer.MaxValue, bottom As Integer = 0, right As Integer = 0
                For Each row As KeyValuePair(Of Integer, Object()) In Cells
                    For c As Integer = 0 To row.Value.Length - 1
                        If row.Value(c) IsNot Nothing Then
                            top = Math.Min(top, row.Key) : bottom = Math.Max(bottom, row.Key)
                            left = Math.Min(left, c) : right = Math.Max(right, c)
                        End If
                    Next
                Next
                ' An empty sheet's used range is its first cell.
                If top = Integer.MaxValue Then top = 0 : left = 0
                Return New Range(Cells, top, left, bottom - top + 1, right - left + 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Inherits _Worksheet

        Friend Sub New(ByVal cells As Dictionary(Of Integer, Object()))
            MyBase.New(cells)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly Sheet As Dictionary(Of Integer, Object())
        Private ReadOnly Top, Left, RowCount, ColumnCount As Integer
        ' What Count counts: cells, or rows or columns after Rows or Columns.
        Private ReadOnly Counted As Integer

        Friend Sub New(ByVal sheet As Dictionary(Of Integer, Object()), ByVal top As Integer, ByVal left As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer, Optional ByVal counted As Integer = -1)
            Me.Sheet = sheet : Me.Top = top : Me.Left = left : Me.RowCount = rowCount : Me.ColumnCount = columnCount
            Me.Counted = If(counted < 0, rowCount * columnCount, counted)
        End Sub

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, Top, Left, RowCount, ColumnCount, RowCount)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, Top, Left, RowCount, ColumnCount, ColumnCount)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Counted
            End Get
        End Property

        ''' <summary>Cells(1, 1) is the range's top-left cell.</summary>
        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(Sheet, Top + RowIndex - 1, Left + ColumnIndex - 1, 1, 1)
            End Get
        End Property

        ''' <summary>The value of the range's top-left cell.</summary>
        Public ReadOnly Property Value2 As Object
            Get
                Dim values As Object() = Nothing
                If Not Sheet.TryGetValue(Top, values) OrElse Left >= values.Length Then Return Nothing
                Return values(Left)
            End Get
        End Property
    End Class
End Namespace
