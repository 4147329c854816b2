''' <summary>
''' StartListsTheTsFilesOfTheCommandLine runs this as a process of its own, so that Form1_Load
''' reads a command line that the test made: it shows Form1 and prints each listed row as source,
''' date and output.
''' </summary>
Module ListFromCommandLine
    Sub Main()
        Dim f As New Form1
        f.Show()
        For i As Integer = 0 To f.DataGridView1.RowCount - 1
            If f.DataGridView1(0, i).Value IsNot Nothing Then
                Console.WriteLine(f.DataGridView1(0, i).Value & vbTab & f.DataGridView1(1, i).Value & vbTab & f.DataGridView2(0, i).Value)
            End If
        Next
    End Sub
End Module
