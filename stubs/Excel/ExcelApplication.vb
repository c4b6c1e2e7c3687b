' Stand-in for an outside program (Microsoft Excel, which the program reaches late-bound through
' CreateObject("Excel.Application")), written from the program's callers: MAIN.Create_excel,
' frmInputs.ExportDataToExcelToolStripMenuItem_Click and frmInputs.ExportFromDump. Not the maker's code.
' It holds workbooks of worksheets of cells; SaveAs writes each worksheet as a CSV file named after the
' workbook and the sheet ("<name>_<sheet>.csv"), so that an export can be read back.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>The application object that CreateObject("Excel.Application") returns.</summary>
<ComVisible(True), ProgId("Excel.Application")>
Public Class ExcelApplication
    Private ReadOnly _workbooks As ExcelWorkbooks

    Public Sub New()
        _workbooks = New ExcelWorkbooks()
    End Sub

    Public ReadOnly Property Workbooks As ExcelWorkbooks
        Get
            Return _workbooks
        End Get
    End Property

    Public ReadOnly Property Application As ExcelApplication
        Get
            Return Me
        End Get
    End Property

    ''' <summary>Held as set: the stand-in never asks, and SaveAs replaces an existing file.</summary>
    Public Property DisplayAlerts As Boolean = True

    ''' <summary>Held as set: the stand-in has no window.</summary>
    Public Property Visible As Boolean = False

    ''' <summary>Closes every workbook without saving it.</summary>
    Public Sub Quit()
        _workbooks.CloseAll()
    End Sub
End Class

''' <summary>The open workbooks.</summary>
Public Class ExcelWorkbooks
    Private ReadOnly _books As New List(Of ExcelWorkbook)

    Friend Sub New()
    End Sub

    ''' <summary>A new workbook with one empty sheet, "Sheet1".</summary>
    Public Function Add() As ExcelWorkbook
        Dim book As New ExcelWorkbook(Me)
        _books.Add(book)
        Return book
    End Function

    Friend Sub Remove(book As ExcelWorkbook)
        _books.Remove(book)
    End Sub

    Friend Sub CloseAll()
        _books.Clear()
    End Sub
End Class

''' <summary>A workbook: its worksheets, the active one, and where it was saved.</summary>
Public Class ExcelWorkbook
    Private ReadOnly _owner As ExcelWorkbooks
    Private ReadOnly _sheets As ExcelSheets
    Private _savedAs As String

    Friend Sub New(owner As ExcelWorkbooks)
        _owner = owner
        _sheets = New ExcelSheets(Me)
        _sheets.Add()
    End Sub

    Public ReadOnly Property Worksheets As ExcelSheets
        Get
            Return _sheets
        End Get
    End Property

    Public ReadOnly Property Sheets As ExcelSheets
        Get
            Return _sheets
        End Get
    End Property

    Public Property ActiveSheet As ExcelWorksheet

    ''' <summary>
    ''' Writes each worksheet, in tab order, to "&lt;Filename&gt;_&lt;sheet name&gt;.csv" (an Excel
    ''' extension on Filename is dropped first). Characters that a file name can't hold become "_".
    ''' </summary>
    Public Sub SaveAs(Filename As String)
        Dim basePath As String = Filename
        Dim extension As String = Path.GetExtension(basePath).ToLowerInvariant()
        If extension = ".xls" OrElse extension = ".xlsx" OrElse extension = ".xlsm" OrElse extension = ".csv" Then
            basePath = basePath.Substring(0, basePath.Length - extension.Length)
        End If
        For Each sheet As ExcelWorksheet In _sheets
            Dim safeName As New StringBuilder(sheet.Name)
            For Each c As Char In Path.GetInvalidFileNameChars()
                safeName.Replace(c, "_"c)
            Next
            File.WriteAllText(basePath & "_" & safeName.ToString() & ".csv", sheet.ToCsv(), New UTF8Encoding(False))
        Next
        _savedAs = Filename
    End Sub

    ''' <summary>Closes the workbook; with SaveChanges True it is first saved again where it was saved.</summary>
    Public Sub Close(Optional SaveChanges As Object = Nothing)
        If IsGiven(SaveChanges) AndAlso CBool(SaveChanges) AndAlso _savedAs IsNot Nothing Then SaveAs(_savedAs)
        _owner.Remove(Me)
    End Sub

    Friend Shared Function IsGiven(argument As Object) As Boolean
        Return argument IsNot Nothing AndAlso Not TypeOf argument Is Reflection.Missing
    End Function
End Class

''' <summary>The worksheets of a workbook, in tab order, by 1-based position.</summary>
Public Class ExcelSheets
    Implements IEnumerable

    Private ReadOnly _book As ExcelWorkbook
    Private ReadOnly _list As New List(Of ExcelWorksheet)
    Private _created As Integer

    Friend Sub New(book As ExcelWorkbook)
        _book = book
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _list.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As ExcelWorksheet
        Get
            Return _list(Index - 1)
        End Get
    End Property

    ''' <summary>Adds a new sheet, "Sheet&lt;n&gt;", before the active sheet and makes it the active sheet.</summary>
    Public Function Add() As ExcelWorksheet
        Dim name As String
        Do
            _created += 1
            name = "Sheet" & _created
        Loop While Find(name) IsNot Nothing
        Dim sheet As New ExcelWorksheet(_book, name)
        _list.Insert(If(_book.ActiveSheet Is Nothing, _list.Count, _list.IndexOf(_book.ActiveSheet)), sheet)
        _book.ActiveSheet = sheet
        Return sheet
    End Function

    Friend Function Find(name As String) As ExcelWorksheet
        Return _list.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Sub Remove(sheet As ExcelWorksheet)
        If _list.Count = 1 Then Throw New InvalidOperationException("A workbook must keep at least one worksheet.")
        Dim index As Integer = _list.IndexOf(sheet)
        _list.RemoveAt(index)
        If _book.ActiveSheet Is sheet Then _book.ActiveSheet = _list(Math.Min(index, _list.Count - 1))
    End Sub

    Friend Sub MoveTo(sheet As ExcelWorksheet, Before As Object, After As Object)
        If Before Is sheet OrElse After Is sheet Then Return
        _list.Remove(sheet)
        If ExcelWorkbook.IsGiven(After) Then
            _list.Insert(_list.IndexOf(DirectCast(After, ExcelWorksheet)) + 1, sheet)
        ElseIf ExcelWorkbook.IsGiven(Before) Then
            _list.Insert(_list.IndexOf(DirectCast(Before, ExcelWorksheet)), sheet)
        Else
            _list.Add(sheet)
        End If
    End Sub

    ''' <summary>Walks a copy of the list, so a sheet can be deleted inside a For Each.</summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>A worksheet: a name and its cells, by 1-based row and column.</summary>
Public Class ExcelWorksheet
    Private ReadOnly _book As ExcelWorkbook
    Private ReadOnly _cells As New Dictionary(Of Long, Object)
    Private _name As String
    Private _lastRow As Integer
    Private _lastColumn As Integer

    Friend Sub New(book As ExcelWorkbook, name As String)
        _book = book
        _name = name
    End Sub

    ''' <summary>The tab's name; two sheets of a workbook can't share one.</summary>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            Dim other = _book.Sheets.Find(value)
            If other IsNot Nothing AndAlso other IsNot Me Then
                Throw New ArgumentException("The workbook already has a worksheet named '" & value & "'.")
            End If
            _name = value
        End Set
    End Property

    ''' <summary>The one-cell range at an address such as "A1".</summary>
    Public Function Range(Cell1 As String) As ExcelRange
        Dim row, column As Integer
        ParseAddress(Cell1, row, column)
        Return New ExcelRange(Me, row, column, 1, 1)
    End Function

    ''' <summary>Removes the sheet from its workbook.</summary>
    Public Sub Delete()
        _book.Sheets.Remove(Me)
    End Sub

    ''' <summary>Moves the sheet before or after another sheet of the workbook (to the end given neither).</summary>
    Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        _book.Sheets.MoveTo(Me, Before, After)
    End Sub

    Private Shared Sub ParseAddress(address As String, ByRef row As Integer, ByRef column As Integer)
        Dim text As String = address.Replace("$", "").Trim().ToUpperInvariant()
        Dim i As Integer = 0
        column = 0
        While i < text.Length AndAlso text(i) >= "A"c AndAlso text(i) <= "Z"c
            column = column * 26 + (AscW(text(i)) - AscW("A"c) + 1)
            i += 1
        End While
        If column = 0 OrElse i = text.Length OrElse Not Integer.TryParse(text.Substring(i), row) OrElse row < 1 Then
            Throw New ArgumentException("Not a cell address: '" & address & "'.")
        End If
    End Sub

    Private Shared Function Key(row As Integer, column As Integer) As Long
        Return CLng(row) * 100000L + column
    End Function

    Friend Function GetCell(row As Integer, column As Integer) As Object
        Dim value As Object = Nothing
        _cells.TryGetValue(Key(row, column), value)
        Return value
    End Function

    Friend Sub SetCell(row As Integer, column As Integer, value As Object)
        If value Is Nothing OrElse TypeOf value Is DBNull OrElse (TypeOf value Is String AndAlso CStr(value).Length = 0) Then
            _cells.Remove(Key(row, column))
            Return
        End If
        _cells(Key(row, column)) = value
        _lastRow = Math.Max(_lastRow, row)
        _lastColumn = Math.Max(_lastColumn, column)
    End Sub

    ''' <summary>The cells from A1 to the last row and column that were written, as CSV lines.</summary>
    Friend Function ToCsv() As String
        Dim text As New StringBuilder()
        For row As Integer = 1 To _lastRow
            For column As Integer = 1 To _lastColumn
                If column > 1 Then text.Append(","c)
                text.Append(CsvField(GetCell(row, column)))
            Next
            text.Append(vbCrLf)
        Next
        Return text.ToString()
    End Function

    Private Shared Function CsvField(value As Object) As String
        Dim text As String
        If value Is Nothing Then
            Return ""
        ElseIf TypeOf value Is Double Then
            text = DirectCast(value, Double).ToString("R", CultureInfo.InvariantCulture)
        ElseIf TypeOf value Is Single Then
            text = DirectCast(value, Single).ToString("R", CultureInfo.InvariantCulture)
        ElseIf TypeOf value Is Boolean Then
            text = If(DirectCast(value, Boolean), "TRUE", "FALSE")
        ElseIf TypeOf value Is Date Then
            text = DirectCast(value, Date).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        ElseIf TypeOf value Is IFormattable Then
            text = DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Else
            text = value.ToString()
        End If
        If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            text = """" & text.Replace("""", """""") & """"
        End If
        Return text
    End Function
End Class

''' <summary>A block of cells of a worksheet.</summary>
Public Class ExcelRange
    Private ReadOnly _sheet As ExcelWorksheet
    Private ReadOnly _row As Integer
    Private ReadOnly _column As Integer
    Private ReadOnly _rows As Integer
    Private ReadOnly _columns As Integer

    Friend Sub New(sheet As ExcelWorksheet, row As Integer, column As Integer, rows As Integer, columns As Integer)
        _sheet = sheet
        _row = row
        _column = column
        _rows = rows
        _columns = columns
    End Sub

    ''' <summary>The block of that many rows and columns from the same top-left cell.</summary>
    Public Function Resize(RowSize As Integer, ColumnSize As Integer) As ExcelRange
        If RowSize < 1 OrElse ColumnSize < 1 Then Throw New ArgumentException("A range needs at least one row and one column.")
        Return New ExcelRange(_sheet, _row, _column, RowSize, ColumnSize)
    End Function

    ''' <summary>
    ''' One cell's value, or for a block a 1-based 2-D array. Setting a 2-D array writes its elements from
    ''' the top-left cell (cells of the block beyond the array are emptied, elements beyond the block are
    ''' left out); a 1-D array fills each row; any other value fills every cell.
    ''' </summary>
    Public Property Value As Object
        Get
            If _rows = 1 AndAlso _columns = 1 Then Return _sheet.GetCell(_row, _column)
            Dim result As Array = Array.CreateInstance(GetType(Object), {_rows, _columns}, {1, 1})
            For i As Integer = 0 To _rows - 1
                For j As Integer = 0 To _columns - 1
                    result.SetValue(_sheet.GetCell(_row + i, _column + j), i + 1, j + 1)
                Next
            Next
            Return result
        End Get
        Set(value As Object)
            Dim block As Array = TryCast(value, Array)
            For i As Integer = 0 To _rows - 1
                For j As Integer = 0 To _columns - 1
                    Dim cell As Object = value
                    If block IsNot Nothing AndAlso block.Rank = 2 Then
                        cell = Nothing
                        If i < block.GetLength(0) AndAlso j < block.GetLength(1) Then
                            cell = block.GetValue(block.GetLowerBound(0) + i, block.GetLowerBound(1) + j)
                        End If
                    ElseIf block IsNot Nothing Then
                        cell = If(j < block.Length, block.GetValue(block.GetLowerBound(0) + j), Nothing)
                    End If
                    _sheet.SetCell(_row + i, _column + j, cell)
                Next
            Next
        End Set
    End Property
End Class
