''' <summary>
''' Each test gets a temporary folder holding a two-sheet workbook, runs the program's entry points
''' while an idle handler closes every message box and records its caption, then reopens the
''' workbook to check cells, captions and untouched bytes. Dispose deletes the folder with
''' everything the test left in it.
''' </summary>
Public Class WriteCellTests
    Implements IDisposable

    ''' <summary>
    ''' A random name per instance keeps each test's files apart from the others'.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly book As String = Path.Combine(folder, "book.xlsx")

    Public Sub New()
        Directory.CreateDirectory(folder)
        Using workbook As New XLWorkbook()
            workbook.AddWorksheet("First").Cell(1, 1).Value = "keep"
            workbook.AddWorksheet("Second").Cell(1, 1).Value = "other"
            workbook.SaveAs(book)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' Runs the action, closing each message box that it shows, and returns their captions. Its first step starts
    ' Mono's Application, which asks for UIAutomationWinforms: that must come before any resolver is registered.
    Private Shared Function boxes(ByVal action As Action) As List(Of String)
        Dim captions As New List(Of String)
        Dim close As EventHandler =
            Sub()
                ' ToArray copies the open forms first, because closing a box changes OpenForms
                ' while it is being walked.
                For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    captions.Add(box.Text)
                    box.Close()
                Next
            End Sub
        ' Idle fires while a shown box's message loop waits, so the box is closed and the action
        ' can go on.
        AddHandler Application.Idle, close
        Try
            action()
        Finally
            ' Removed in Finally so that a throwing action leaves no closer attached for the next
            ' test.
            RemoveHandler Application.Idle, close
        End Try
        Return captions
    End Function

    Private Function cell(ByVal sheet As Integer, ByVal address As String) As String
        Using workbook As New XLWorkbook(book)
            Return workbook.Worksheet(sheet).Cell(address).Value.ToString()
        End Using
    End Function

    <Fact>
    Public Sub Main_writes_the_cell_of_the_first_sheet()
        ' Arguments are path, row, column and content, so row 2 and column 3 address C2.
        Assert.Equal({"Cell entry"}, boxes(Sub() start.Main({book, "2", "3", "150.25"})))
        Assert.Equal("150.25", cell(1, "C2"))
        Assert.Equal("keep", cell(1, "A1"))
        Assert.Equal("other", cell(2, "A1"))
        ' No copy named after the template plus counter 1 may be left in the folder.
        Assert.False(File.Exists(Path.Combine(folder, "book1.xlsx")))
    End Sub

    <Fact>
    Public Sub journal_entry_writes_its_cell()
        Assert.Equal({"Cell entry"}, boxes(Sub() start.journal_entry(book, 4, 2, "entry")))
        Assert.Equal("entry", cell(1, "B4"))
    End Sub

    <Fact>
    Public Sub Missing_or_wrong_arguments_show_their_box_and_leave_the_file()
        Dim before As Byte() = File.ReadAllBytes(book)
        Assert.Equal({"Input Error"}, boxes(Sub() start.Main({book, "2"})))
        Assert.Equal({"Missing File"}, boxes(Sub() start.Main({book & ".none", "2", "3"})))
        ' Row 0, like column 1.5 below, is rejected with a box whose caption is empty.
        Assert.Equal({""}, boxes(Sub() start.Main({book, "0", "3"})))
        Assert.Equal({""}, boxes(Sub() start.Main({book, "2", "1.5"})))
        Assert.Equal(before, File.ReadAllBytes(book))
    End Sub

    <Fact>
    Public Sub Content_left_out_writes_an_empty_cell()
        boxes(Sub() start.Main({book, "1", "1"}))
        Assert.Equal("", cell(1, "A1"))
    End Sub

    <Fact>
    Public Sub A_failed_open_or_save_shows_its_box_and_keeps_the_file()
        Dim before As Byte() = File.ReadAllBytes(book)
        ' A directory takes the name book1.xlsx, so writing a file there fails after the entry
        ' box.
        Directory.CreateDirectory(Path.Combine(folder, "book1.xlsx"))
        Assert.Equal({"Cell entry", "An Error occured while saving"}, boxes(Sub() start.Main({book, "2", "3", "1"})))
        Assert.Equal(before, File.ReadAllBytes(book))
        ' Text that is no workbook makes the open fail, so only the error box appears.
        File.WriteAllText(book, "text")
        Assert.Equal({"An Error occured while saving"}, boxes(Sub() start.Main({book, "2", "3", "1"})))
    End Sub

    <Fact>
    Public Sub An_assembly_that_resolver_does_not_know_gets_a_box_and_no_assembly()
        Dim load As Action =
            Sub()
                Dim program As New write_excel_cell
                ' An unknown name must still end in FileNotFoundException, not in a loaded
                ' assembly.
                Assert.Throws(Of FileNotFoundException)(Function() Reflection.Assembly.Load("no.such.assembly"))
            End Sub
        Assert.Contains("", boxes(load))
    End Sub
End Class
