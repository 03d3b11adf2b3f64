' Stand-in for Excel's interop assembly: there is no Excel and no COM here, so it reads and writes
' workbooks through ClosedXML. It holds only the members that excel_write calls.

Public Class Application
    Public Property AlertBeforeOverwriting As Boolean
    Public Property Visible As Boolean
    Public Property DefaultFilePath As String = ""
    Public ReadOnly Property Workbooks As New Workbooks(Me)

    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Private ReadOnly app As Application
    Private added As Integer

    Friend Sub New(ByVal app As Application)
        Me.app = app
    End Sub

    ' Opens the template as a new workbook, named after it and a number.
    Public Function Add(ByVal Template As Object) As Workbook
        added += 1
        Return New Workbook(app, CStr(Template), Path.GetFileNameWithoutExtension(CStr(Template)) & added)
    End Function
End Class

Public Class Workbook
    Private ReadOnly app As Application
    Private ReadOnly book As XLWorkbook
    Private ReadOnly name As String
    Private ReadOnly extension As String
    Public ReadOnly Property Sheets As Sheets
    Public ReadOnly Property Saved As Boolean
    Public ReadOnly Property FullName As String

    Friend Sub New(ByVal app As Application, ByVal template As String, ByVal name As String)
        Me.app = app
        book = New XLWorkbook(template)
        extension = Path.GetExtension(template)
        _Sheets = New Sheets(book)
        Me.name = name
        _FullName = name
    End Sub

    ' A new workbook is saved into DefaultFilePath.
    Public Sub Save()
        Dim target As String = Path.Combine(app.DefaultFilePath, name & extension)
        book.SaveAs(target)
        _FullName = target
        _Saved = True
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        book.Dispose()
    End Sub
End Class

Public Class Sheets
    Private ReadOnly book As XLWorkbook

    Friend Sub New(ByVal book As XLWorkbook)
        Me.book = book
    End Sub

    Public Function Item(ByVal Index As Object) As Object
        Return New Worksheet(book.Worksheet(CInt(Index)))
    End Function
End Class

Public Class Worksheet
    Public ReadOnly Property Cells As Range

    Friend Sub New(ByVal sheet As IXLWorksheet)
        _Cells = New Range(sheet)
    End Sub
End Class

Public Class Range
    Private ReadOnly sheet As IXLWorksheet

    Friend Sub New(ByVal sheet As IXLWorksheet)
        Me.sheet = sheet
    End Sub

    ' Text that reads as a number is stored as one, as Excel does.
    Public WriteOnly Property Item(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Object
        Set(ByVal value As Object)
            Dim cell As IXLCell = sheet.Cell(CInt(RowIndex), CInt(ColumnIndex))
            Dim number As Double
            If Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Nothing, number) Then
                cell.Value = number
            Else
                cell.Value = CStr(value)
            End If
        End Set
    End Property
End Class
