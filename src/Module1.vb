' Writes one value into a cell of the first worksheet of an existing Excel file, driving Excel
' through COM interop. Main or journal_entry builds a write_excel_cell, whose constructor hooks
' assembly resolution so the interop assemblies load from embedded resources. Then run checks the
' arguments, opens a workbook based on the file, writes the cell, saves it and puts the saved file
' in place of the original. Validation failures and errors while writing are shown in message
' boxes and end the run.
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Windows.Forms
Public Class write_excel_cell

    Friend Sub New()
        ' This is registered before run is called, so resolver can supply the interop assemblies
        ' when run first needs Excel types.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf Me.resolver
        AddHandler AppDomain.CurrentDomain.AssemblyLoad, AddressOf Me.loaded
    End Sub

    Friend Sub run(ByVal args() As String)

        If args.Length < 3 Then
            MessageBox.Show("Usage: " & My.Application.Info.AssemblyName & " Filename Row Column [Content]", "Input Error")
            Exit Sub
        End If

        Dim row As Integer
        Dim column As Integer
        Dim content As String
        Dim xlApp As Excel.Application
        Dim workbook As Excel.Workbook
        Dim worksheet As Excel.Worksheet

        'Filename
        Dim filename As String = args(0)
        If Not filename.Length > 0 OrElse Not File.Exists(filename) Then
            MessageBox.Show("Cannot find File" & vbCrLf & filename, "Missing File")
            Exit Sub
        End If

        'Row
        If Integer.TryParse(args(1), row) AndAlso row >= 1 Then
        Else
            MessageBox.Show(args(1) & " is not a valid Rowindex")
            Exit Sub
        End If

        'Column
        If Integer.TryParse(args(2), column) AndAlso column >= 1 Then
        Else
            MessageBox.Show(args(2) & " is not a valid Columnindex")
            Exit Sub
        End If

        'Content
        content = ""
        ' Content is optional; without it an empty string is written, clearing the cell.
        If args.Length > 3 Then
            content = args(3)
        End If

        'Write Changes
        Dim resultfile As String = ""
        Try
            xlApp = New Excel.Application
            xlApp.AlertBeforeOverwriting = False
            xlApp.Visible = False
            ' Workbooks.Add with a path creates a new workbook from the file, so Save writes a
            ' separate file; resultfile takes that path from FullName.
            workbook = xlApp.Workbooks.Add(filename)
            worksheet = workbook.Sheets.Item(1)
            ' Indexes are 1-based, matching the checks above; for example, row 2 and column 3 is
            ' cell C2.
            worksheet.Cells.Item(row, column) = content

            MessageBox.Show(content & " written to " & filename & " in Cell " & row & "/" & column, "Cell entry")

            'Save changes
            xlApp.DefaultFilePath = Path.GetDirectoryName(filename)
            workbook.Save()
            If workbook.Saved Then
                resultfile = workbook.FullName
                workbook.Close()
                xlApp.Quit()
                ' The original is deleted first because File.Move fails if the destination exists.
                File.Delete(filename)
                File.Move(resultfile, filename)
            End If
        Catch ex As Exception
            ' An empty resultfile means the save never completed, so Excel is closed here without
            ' saving.
            If resultfile = "" AndAlso xlApp IsNot Nothing Then
                If workbook IsNot Nothing Then workbook.Close(False)
                xlApp.Quit()
            End If
            If File.Exists(resultfile) Then
                File.Delete(resultfile)
            End If
            MessageBox.Show(ex.Message, "An Error occured while saving")
        End Try

    End Sub

    Protected Function resolver(ByVal sender As Object, ByVal args As ResolveEventArgs) As Reflection.Assembly
        ' The trailing ", " matches that exact simple name only.
        If args.Name.StartsWith("Microsoft.Office.Interop.Excel, ") Then
            Return Reflection.Assembly.Load(My.Resources.Microsoft_Office_Interop_Excel)
        ElseIf args.Name.StartsWith("office, ") Then
            Return Reflection.Assembly.Load(My.Resources.Office)
        ElseIf args.Name.Contains(".resources, ") Then
            ' Satellite resource lookups return Nothing silently, so they don't trigger the
            ' message below.
            Return Nothing
        Else
            MessageBox.Show("Could not load " & args.Name)
            Return Nothing
        End If
    End Function

    Protected Function loaded(ByVal sender As Object, ByVal args As AssemblyLoadEventArgs) As Reflection.Assembly
        Return Nothing
    End Function

End Class

Module start

    Sub Main(ByVal args() As String)
        Dim excel_write As New write_excel_cell
        excel_write.run(args)
    End Sub

    Sub journal_entry(ByVal xls As String, ByVal rowindex As Integer, ByVal columnindex As Integer, ByVal content As String)
        Dim excel_write As New write_excel_cell
        ' The integers become strings here, and run parses them back.
        Dim args() As String = {xls, rowindex, columnindex, content}
        excel_write.run(args)
    End Sub

End Module
