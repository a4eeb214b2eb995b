' Stand-in for Microsoft Excel ("Excel.Application"), compiled in only when the program is not
' built on Windows. It keeps a workbook in a text file, named by the environment variable
' EXCEL_WORKBOOK (workbook.txt in the current folder when unset): one line a cell,
' Sheet!Cell<TAB>value, and the line active<TAB>Sheet naming the active sheet. The file is written
' back after every change. Only the members that ExcelFunctions calls by late binding are here.
<System.Runtime.InteropServices.ProgId("Excel.Application")> _
Public Class ExcelApplication

    Friend Cells As New System.Collections.Generic.Dictionary(Of String, String)(System.StringComparer.OrdinalIgnoreCase)
    Friend ActiveName As String = ""
    Private FileName As String
    Private SelectedRange As ExcelRange

    Public Sub New()
        FileName = System.Environment.GetEnvironmentVariable("EXCEL_WORKBOOK")
        If FileName = "" Then FileName = "workbook.txt"
        If Not System.IO.File.Exists(FileName) Then Exit Sub
        For Each Line As String In System.IO.File.ReadAllLines(FileName)
            Dim Parts() As String = Line.Split(New Char() {ControlChars.Tab}, 2)
            If Parts.Length < 2 Then Continue For
            If Parts(0) = "active" Then
                ActiveName = Parts(1)
            Else
                Cells(Parts(0)) = Parts(1)
            End If
        Next
    End Sub

    Friend Sub Save()
        Dim Lines As New System.Collections.Generic.List(Of String)
        Lines.Add("active" & ControlChars.Tab & ActiveName)
        For Each Cell As System.Collections.Generic.KeyValuePair(Of String, String) In Cells
            Lines.Add(Cell.Key & ControlChars.Tab & Cell.Value)
        Next
        System.IO.File.WriteAllLines(FileName, Lines.ToArray())
    End Sub

    ''' <summary>
    ''' A name with no sheet behind it still gives a sheet here, where Excel raises an error.
    ''' </summary>
    Public Function Sheets(ByVal Name As String) As ExcelSheet
        Return New ExcelSheet(Me, Name)
    End Function

    Public ReadOnly Property ActiveSheet() As ExcelSheet
        Get
            Return New ExcelSheet(Me, ActiveName)
        End Get
    End Property

    Public Function Rows(ByVal Address As String) As ExcelRange
        Return ActiveSheet.Range(Address)
    End Function

    Public Property Selection() As ExcelRange
        Get
            Return SelectedRange
        End Get
        Friend Set(ByVal value As ExcelRange)
            SelectedRange = value
        End Set
    End Property

End Class

Public Class ExcelSheet

    Friend Book As ExcelApplication
    Friend Name As String

    Friend Sub New(ByVal Book As ExcelApplication, ByVal Name As String)
        Me.Book = Book
        Me.Name = Name
    End Sub

    ''' <summary>
    ''' A cell such as "C4", or whole rows such as "11:9999".
    ''' </summary>
    Public Function Range(ByVal Address As String) As ExcelRange
        Return New ExcelRange(Me, Address)
    End Function

End Class

Public Class ExcelRange

    Private Sheet As ExcelSheet
    Private Column As String = ""
    Private FirstRow As Long
    Private LastRow As Long

    Friend Sub New(ByVal Sheet As ExcelSheet, ByVal Address As String)
        Me.Sheet = Sheet
        Address = UCase(Address.Replace("$", ""))
        ' An address with a colon is read as whole rows only, so one such as A1:C5 fails here
        ' though Excel accepts it.
        If InStr(Address, ":") > 0 Then
            FirstRow = CLng(Split(Address, ":")(0))
            LastRow = CLng(Split(Address, ":")(1))
        Else
            Column = Address.TrimEnd("0123456789".ToCharArray())
            FirstRow = CLng(Mid(Address, Len(Column) + 1))
            LastRow = FirstRow
        End If
    End Sub

    Private ReadOnly Property Key() As String
        Get
            Return Sheet.Name & "!" & Column & FirstRow
        End Get
    End Property

    Public Property Value() As Object
        Get
            Dim Text As String = Nothing
            ' The value always comes back as the stored text, where Excel gives numbers as Double.
            If Sheet.Book.Cells.TryGetValue(Key, Text) AndAlso Text <> "" Then Return Text
            Return Nothing
        End Get
        Set(ByVal NewValue As Object)
            If NewValue Is Nothing OrElse CStr(NewValue) = "" Then
                Sheet.Book.Cells.Remove(Key)
            Else
                Sheet.Book.Cells(Key) = CStr(NewValue)
            End If
            Sheet.Book.Save()
        End Set
    End Property

    Public Sub [Select]()
        ' This only records the range, where Excel fails when the range's sheet is not the active
        ' one.
        Sheet.Book.Selection = Me
    End Sub

    ''' <summary>
    ''' Each cell of this sheet inside the range, with its column and row.
    ''' </summary>
    Private Function CellsInside() As System.Collections.Generic.List(Of String())
        Dim Found As New System.Collections.Generic.List(Of String())
        For Each CellKey As String In Sheet.Book.Cells.Keys
            Dim Parts() As String = CellKey.Split("!"c)
            If Parts.Length <> 2 OrElse String.Compare(Parts(0), Sheet.Name, True) <> 0 Then Continue For
            Dim CellColumn As String = UCase(Parts(1)).TrimEnd("0123456789".ToCharArray())
            Dim CellRow As Long = CLng(Mid(Parts(1), Len(CellColumn) + 1))
            If (Column = "" OrElse Column = CellColumn) And CellRow >= FirstRow Then
                Found.Add(New String() {CellKey, CellColumn, CStr(CellRow)})
            End If
        Next
        Return Found
    End Function

    Public Sub ClearContents()
        For Each Cell As String() In CellsInside()
            If CLng(Cell(2)) <= LastRow Then Sheet.Book.Cells.Remove(Cell(0))
        Next
        Sheet.Book.Save()
    End Sub

    ''' <summary>
    ''' With Shift xlUp (-4162) the cells below move up into the room left.
    ''' </summary>
    Public Sub Delete(Optional ByVal Shift As Integer = -4162)
        Dim Moved As New System.Collections.Generic.Dictionary(Of String, String)
        For Each Cell As String() In CellsInside()
            Dim CellRow As Long = CLng(Cell(2))
            ' With any other Shift the cells are only removed and nothing moves, where Excel's
            ' xlToLeft shifts cells in from the right.
            If CellRow > LastRow And Shift = -4162 Then
                Moved(Sheet.Name & "!" & Cell(1) & (CellRow - (LastRow - FirstRow + 1))) = Sheet.Book.Cells(Cell(0))
            End If
            If CellRow <= LastRow Or Shift = -4162 Then Sheet.Book.Cells.Remove(Cell(0))
        Next
        For Each Cell As System.Collections.Generic.KeyValuePair(Of String, String) In Moved
            Sheet.Book.Cells(Cell.Key) = Cell.Value
        Next
        Sheet.Book.Save()
    End Sub

End Class
