' Stand-in for Microsoft Excel, the host program that Experiment_ToExcel (mdlExperiment.vb) drives
' by late binding: CreateObject("Excel.Application", "") finds ExcelApplication by its ProgId. It
' has only the members that Experiment_ToExcel calls, with their parameters named as the calls name
' them. A query table reads a text file's rows (comma-delimited, double-quoted fields), AutoFilter
' hides the rows whose field does not meet the criteria, and Save or SaveAs writes the rows still
' shown as plain text, a row a line, its cells separated by tabs.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Excel.Application")> Public Class ExcelApplication
    Public Visible As Boolean = False
    Public WindowState As Integer
    Public ReadOnly Workbooks As New ExcelWorkbooks(Me)
    Public ActiveWorkbook As ExcelWorkbook
    Public Selection As ExcelRange

    Public ReadOnly Property Parent() As ExcelApplication
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ActiveSheet() As ExcelWorksheet
        Get
            Return ActiveWorkbook.Sheet
        End Get
    End Property

    Public ReadOnly Property Cells() As ExcelRange
        Get
            Return New ExcelRange(ActiveSheet, 1, Integer.MaxValue)
        End Get
    End Property

    Public Function Range(ByVal Address As String) As ExcelRange
        Return ActiveSheet.Range(Address)
    End Function

    ''' <summary>
    ''' A window by its number (1 is the first workbook's) or by its workbook's name.
    ''' </summary>
    Public Function Windows(ByVal Index As Object) As ExcelWindow
        For i As Integer = 0 To Workbooks.Items.Count - 1
            If TypeOf Index Is String Then
                If String.Equals(Workbooks.Items(i).Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return Workbooks.Items(i).Window
            ElseIf CInt(Index) = i + 1 Then
                Return Workbooks.Items(i).Window
            End If
        Next
        Throw New ArgumentException("No window " & CStr(Index) & ".")
    End Function
End Class

Public Class ExcelWorkbooks
    Public ReadOnly Items As New List(Of ExcelWorkbook)
    Private ReadOnly App As ExcelApplication

    Public Sub New(ByVal Owner As ExcelApplication)
        App = Owner
    End Sub

    Public Function Add() As ExcelWorkbook
        Dim wb As New ExcelWorkbook(App, "Book" & (Items.Count + 1))
        Items.Add(wb)
        App.ActiveWorkbook = wb
        Return wb
    End Function
End Class

Public Class ExcelWindow
    Public Visible As Boolean = True
    Public WindowState As Integer
    Private ReadOnly Book As ExcelWorkbook

    Public Sub New(ByVal Owner As ExcelWorkbook)
        Book = Owner
    End Sub

    Public Sub Activate()
        Book.Activate()
    End Sub
End Class

Public Class ExcelWorkbook
    Public Name As String
    Public FullName As String = ""
    Public ReadOnly Sheet As ExcelWorksheet
    Public ReadOnly Window As ExcelWindow
    Private ReadOnly App As ExcelApplication

    Public Sub New(ByVal Owner As ExcelApplication, ByVal NewName As String)
        App = Owner
        Name = NewName
        Window = New ExcelWindow(Me)
        Sheet = New ExcelWorksheet(Owner)
    End Sub

    Public Sub Activate()
        App.ActiveWorkbook = Me
    End Sub

    Public Sub Save()
        Sheet.WriteShownRows(FullName)
    End Sub

    Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing, _
                      Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing, _
                      Optional ByVal CreateBackup As Object = Nothing)
        Sheet.WriteShownRows(Filename)
        FullName = Filename
        Name = Path.GetFileName(Filename.Replace("\", "/"))
    End Sub
End Class

Public Class ExcelWorksheet
    Friend ReadOnly Data As New List(Of String())
    Friend ReadOnly Hidden As New List(Of Boolean)
    Public ReadOnly QueryTables As ExcelQueryTables
    Friend ReadOnly App As ExcelApplication

    Public Sub New(ByVal Owner As ExcelApplication)
        App = Owner
        QueryTables = New ExcelQueryTables(Me)
    End Sub

    ''' <summary>
    ''' "A1" and "1:1" give row 1; an address with no row number, such as "A:A", gives every row.
    ''' </summary>
    Public Function Range(ByVal Address As String) As ExcelRange
        Dim digits As String = ""
        For Each c As Char In Address.Split(":"c)(0)
            If Char.IsDigit(c) Then digits &= c
        Next
        If digits = "" Then Return New ExcelRange(Me, 1, Integer.MaxValue)
        Return New ExcelRange(Me, CInt(digits), CInt(digits))
    End Function

    Public Function Rows(ByVal Address As String) As ExcelRange
        Return Range(Address)
    End Function

    Public Function Columns(ByVal Address As String) As ExcelRange
        Return Range(Address)
    End Function

    Friend Sub WriteShownRows(ByVal FileName As String)
        Using w As New StreamWriter(FileName, False)
            For i As Integer = 0 To Data.Count - 1
                If Not Hidden(i) Then w.WriteLine(String.Join(vbTab, Data(i)))
            Next
        End Using
    End Sub
End Class

Public Class ExcelRange
    Public ColumnWidth As Double
    Friend ReadOnly FirstRow, LastRow As Integer
    Private ReadOnly Sheet As ExcelWorksheet

    Public Sub New(ByVal Owner As ExcelWorksheet, ByVal First As Integer, ByVal Last As Integer)
        Sheet = Owner
        FirstRow = First
        LastRow = Last
    End Sub

    Public Sub [Select]()
        Sheet.App.Selection = Me
    End Sub

    Public Sub Activate()
        [Select]()
    End Sub

    Public Sub ClearContents()
        For i As Integer = FirstRow - 1 To Math.Min(LastRow, Sheet.Data.Count) - 1
            Sheet.Data(i) = New String() {}
        Next
    End Sub

    ''' <summary>
    ''' Switches the filter on with the range's first row as headings: every row shows.
    ''' </summary>
    Public Sub AutoFilter()
        For i As Integer = FirstRow To Sheet.Data.Count - 1
            Sheet.Hidden(i) = False
        Next
    End Sub

    ''' <summary>
    ''' Shows only the rows below the headings whose field meets Criteria1: "=v" or "v" for equal
    ''' to v, "&lt;&gt;v" for not equal to v.
    ''' </summary>
    Public Sub AutoFilter(ByVal Field As Integer, ByVal Criteria1 As String, ByVal [Operator] As Integer)
        Dim notEqual As Boolean = Criteria1.StartsWith("<>")
        Dim value As String = Criteria1.Substring(If(notEqual, 2, If(Criteria1.StartsWith("="), 1, 0)))
        For i As Integer = FirstRow To Sheet.Data.Count - 1
            Dim cell As String = If(Sheet.Data(i).Length >= Field, Sheet.Data(i)(Field - 1), "")
            Sheet.Hidden(i) = ((cell = value) = notEqual)
        Next
    End Sub
End Class

Public Class ExcelQueryTables
    Private ReadOnly Sheet As ExcelWorksheet
    Private ReadOnly Items As New List(Of ExcelQueryTable)

    Public Sub New(ByVal Owner As ExcelWorksheet)
        Sheet = Owner
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ExcelQueryTable
        Get
            Return Items(Index - 1)
        End Get
    End Property

    ''' <summary>
    ''' Connection is "TEXT;" and the file's path.
    ''' </summary>
    Public Function Add(ByVal Connection As String, ByVal Destination As ExcelRange) As ExcelQueryTable
        Dim qt As New ExcelQueryTable(Me, Sheet, Mid(Connection, InStr(Connection, ";") + 1), Destination.FirstRow)
        Items.Add(qt)
        Return qt
    End Function

    Friend Sub Remove(ByVal qt As ExcelQueryTable)
        Items.Remove(qt)
    End Sub
End Class

Public Class ExcelQueryTable
    Public Name As String
    Public FieldNames, RowNumbers, FillAdjacentFormulas, PreserveFormatting, RefreshOnFileOpen, SavePassword, SaveData As Boolean
    Public AdjustColumnWidth, TextFilePromptOnRefresh, TextFileConsecutiveDelimiter, TextFileTabDelimiter As Boolean
    Public TextFileSemicolonDelimiter, TextFileCommaDelimiter, TextFileSpaceDelimiter, TextFileTrailingMinusNumbers As Boolean
    Public RefreshStyle, RefreshPeriod, TextFilePlatform, TextFileStartRow, TextFileParseType, TextFileTextQualifier As Integer
    Private ReadOnly Owner As ExcelQueryTables
    Private ReadOnly Sheet As ExcelWorksheet
    Private ReadOnly FileName As String
    Private ReadOnly FirstRow As Integer

    Public Sub New(ByVal Tables As ExcelQueryTables, ByVal Target As ExcelWorksheet, ByVal TextFile As String, ByVal Row As Integer)
        Owner = Tables
        Sheet = Target
        FileName = TextFile
        FirstRow = Row
    End Sub

    Public Sub Delete()
        Owner.Remove(Me)
    End Sub

    ''' <summary>
    ''' Reads the text file into the sheet, a line a row, from the destination's row on.
    ''' </summary>
    Public Sub Refresh(Optional ByVal BackgroundQuery As Boolean = True)
        Dim n As Integer = FirstRow - 1
        For Each line As String In File.ReadAllLines(FileName, System.Text.Encoding.Default)
            While Sheet.Data.Count <= n
                Sheet.Data.Add(New String() {})
                Sheet.Hidden.Add(False)
            End While
            Sheet.Data(n) = SplitFields(line)
            n += 1
        Next
    End Sub

    ''' <summary>
    ''' Splits at commas outside double quotes; a quoted field loses its quotes and two quotes in
    ''' it stand for one. The line  "a","b,c",1  gives a | b,c | 1.
    ''' </summary>
    Private Function SplitFields(ByVal line As String) As String()
        Dim fields As New List(Of String)
        Dim cur As New System.Text.StringBuilder
        Dim quoted As Boolean = False
        Const q As Char = """"c
        For i As Integer = 0 To line.Length - 1
            Dim c As Char = line(i)
            If quoted AndAlso c = q AndAlso i + 1 < line.Length AndAlso line(i + 1) = q Then
                cur.Append(q)
                i += 1
            ElseIf c = q AndAlso (quoted OrElse TextFileTextQualifier = 1) Then
                quoted = Not quoted
            ElseIf c = ","c AndAlso Not quoted AndAlso TextFileCommaDelimiter Then
                fields.Add(cur.ToString)
                cur.Length = 0
            Else
                cur.Append(c)
            End If
        Next
        fields.Add(cur.ToString)
        Return fields.ToArray
    End Function
End Class
