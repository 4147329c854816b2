Imports System.IO
Imports System.Reflection

''' <summary>
''' The jobs of Form1 and Form2, run on the real forms shown under Xvfb. 開始 and 強制終了 need the
''' stand-ins of stubs/ on PATH and LD_LIBRARY_PATH, as the README's test command sets them.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' A new random temp folder per test, since xUnit builds a new instance for each Fact.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Deleted by both the constructor and Dispose, so one test's saved folders are not read by the
    ''' next.
    ''' </summary>
    Private ReadOnly settingsFile As String = Path.Combine(Application.StartupPath, "TsTKsettings.config")
    Private form As Form1

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        Dim rnd As New Random()
        For Each name In {"a.ts", "b.ts"}
            ' data(300000) holds 300001 random bytes, so the two recordings differ and copies can
            ' be checked byte for byte.
            Dim data(300000) As Byte
            rnd.NextBytes(data)
            File.WriteAllBytes(Path.Combine(dir, name), data)
        Next
        File.WriteAllText(Path.Combine(dir, "notes.txt"), "not a recording")
        File.Delete(settingsFile)
        ' Module1 fields outlive each form within the process, so they are reset here before every
        ' test.
        srcPath = ""
        dstPath = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        File.Delete(settingsFile)
        Directory.Delete(dir, True)
    End Sub

    Private Function Open() As Form1
        form = New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Function F(ByVal name As String) As String
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>Column 0 of a grid up to the first blank row.</summary>
    Private Shared Function Names(ByVal grid As DataGridView) As String()
        Dim list As New List(Of String)
        ' Stops at the first row whose cell 0 is Nothing, so trailing blank rows are not counted.
        While list.Count < grid.RowCount AndAlso grid(0, list.Count).Value IsNot Nothing
            list.Add(grid(0, list.Count).Value)
        End While
        Return list.ToArray()
    End Function

    ''' <summary>Both lists hold these files of dir in this order, each with its output name beside it.</summary>
    Private Sub AssertListed(ParamArray files As String())
        Assert.Equal(files.Select(Function(n) F(n)), Names(form.DataGridView1))
        ' Output names are dir, a backslash, the base name and .000.ts, e.g. a.ts gives
        ' dir\a.000.ts.
        Assert.Equal(files.Select(Function(n) dir & "\" & Path.GetFileNameWithoutExtension(n) & ".000.ts"), Names(form.DataGridView2))
    End Sub

    Private Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        ' Invokes the protected On... method by reflection, raising the control's event without
        ' real input.
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Private Shared Sub DropFiles(ByVal target As Control, ParamArray files As String())
        ' The FileDrop DataObject carries the paths; key state and the x, y point are all 0.
        Raise(target, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy))
    End Sub

    ''' <summary>Answers the next modal dialog from a timer started before the click that opens it.</summary>
    Private Shared Sub Answer(ByVal action As Action(Of Form))
        ' Timer ticks still run while ShowDialog pumps its own message loop, so the handler
        ' reaches the dialog although the click that opened it has not returned.
        Dim t As New Timer() With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' The newest open form is tested for Modal, so ticks that fire
                               ' before the dialog appears do nothing.
                               Dim d As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                               If d.Modal Then
                                   t.Stop()
                                   action(d)
                               End If
                           End Sub
        t.Start()
    End Sub

    Private Shared Sub Click(ByVal dialog As Form, ByVal text As String)
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub StartListsTheTsFilesOfTheCommandLine()
        ' Runs the test assembly itself under mono with two .ts files, a .txt file and a folder as
        ' arguments, so Form1 reads a real command line.
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}"" ""{3}"" ""{4}""", New Uri(GetType(Form1Tests).Assembly.CodeBase).LocalPath, F("b.ts"), F("notes.txt"), F("sub"), F("a.ts")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Dim p As Process = Process.Start(psi)
        Dim lines As String() = p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        p.WaitForExit()

        ' Only the two .ts files are expected, in argument order, each as path, last-write time
        ' and output name joined by tabs.
        Assert.Equal({F("b.ts") & vbTab & File.GetLastWriteTime(F("b.ts")) & vbTab & dir & "\b.000.ts",
                      F("a.ts") & vbTab & File.GetLastWriteTime(F("a.ts")) & vbTab & dir & "\a.000.ts"}, lines)
    End Sub

    <Fact>
    Public Sub FolderButtonListsTheFoldersTsFiles()
        Open()
        DropFiles(form, F("notes.txt"), F("b.ts"))
        srcPath = dir
        ' Armed before the click, because PerformClick does not return until the dialog closes.
        Answer(Sub(d) Click(d, "OK"))
        form.Button1.PerformClick()

        ' Sorted first, as folder order is not fixed; the earlier drop must be replaced, with
        ' notes.txt and sub left out.
        Assert.Equal({F("a.ts"), F("b.ts")}, Names(form.DataGridView1).OrderBy(Function(s) s))
        Assert.Equal({dir & "\a.000.ts", dir & "\b.000.ts"}, Names(form.DataGridView2).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub FileButtonListsTheChosenTsFiles()
        Open()
        DropFiles(form, F("a.ts"))
        srcPath = dir
        Answer(Sub(d)
                   ' The empty combo box is the file-name box; of the two typed names only b.ts is
                   ' expected, replacing the dropped a.ts.
                   d.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = """b.ts"" ""notes.txt"""
                   Click(d, "Open")
               End Sub)
        form.Button2.PerformClick()

        AssertListed("b.ts")
    End Sub

    <Fact>
    Public Sub DropOnTheFormReplacesAndOnTheGridAppends()
        Open()
        DropFiles(form, F("b.ts"), F("notes.txt"), F("sub"))
        ' A drop on the form replaces the list: after this one only a.ts remains, and notes.txt
        ' and sub never appear.
        DropFiles(form, F("a.ts"))
        AssertListed("a.ts")

        DropFiles(form.DataGridView1, F("b.ts"), F("notes.txt"))
        AssertListed("a.ts", "b.ts")

        ' 文字列のドロップは何もしない
        Raise(form.DataGridView1, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.Text, "a.ts"), 0, 0, 0, DragDropEffects.All, DragDropEffects.Move))
        AssertListed("a.ts", "b.ts")
    End Sub

    <Fact>
    Public Sub ClearAllLeaves20BlankRows()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        ' Clearing all is expected to keep 20 blank rows in each grid, which Names reads as no
        ' names.
        form.Button3.PerformClick()

        Assert.Equal(20, form.DataGridView1.RowCount)
        Assert.Equal(20, form.DataGridView2.RowCount)
        Assert.Empty(Names(form.DataGridView1))
        Assert.Empty(Names(form.DataGridView2))
    End Sub

    <Fact>
    Public Sub ClearSelectedRemovesTheRowFromBothLists()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        ' Only the source row is selected, yet the paired output row must go too.
        form.DataGridView1.Rows(0).Selected = True
        form.Button4.PerformClick()

        AssertListed("b.ts")
    End Sub

    <Fact>
    Public Sub HeaderClickSortsAscendingThenDescending()
        Open()
        DropFiles(form, F("b.ts"), F("a.ts"))
        Dim headerClick As New DataGridViewCellMouseEventArgs(0, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))

        Raise(form.DataGridView1, "OnColumnHeaderMouseClick", headerClick)
        AssertListed("a.ts", "b.ts")

        ' A second click on the same header reverses the order, and the output grid must follow
        ' each time.
        Raise(form.DataGridView1, "OnColumnHeaderMouseClick", headerClick)
        AssertListed("b.ts", "a.ts")
    End Sub

    <Fact>
    Public Sub DraggingARowMovesIt()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        Dim grid As DataGridView = form.DataGridView1
        Dim fromRow As Rectangle = grid.GetRowDisplayRectangle(0, False)
        ' DragEventArgs carries screen coordinates, hence PointToScreen for the drop point, while
        ' the mouse-down uses client coordinates.
        Dim toRow As Point = grid.PointToScreen(grid.GetRowDisplayRectangle(1, False).Location + New Size(5, 5))

        Raise(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, fromRow.X + 5, fromRow.Y + 5, 0))
        ' The DataObject wraps the row itself; dropping row 0 on row 1 should leave b.ts above
        ' a.ts.
        Raise(grid, "OnDragDrop", New DragEventArgs(New DataObject(grid.Rows(0)), 0, toRow.X, toRow.Y, DragDropEffects.Move, DragDropEffects.Move))

        AssertListed("b.ts", "a.ts")

        ' 見出しの上に落とした行は動かない
        Dim header As Point = grid.PointToScreen(New Point(5, 5))
        ' Client point (5, 5), used for header, lies in the column header row above the first data
        ' row.
        Raise(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, fromRow.X + 5, fromRow.Y + 5, 0))
        Raise(grid, "OnDragDrop", New DragEventArgs(New DataObject(grid.Rows(0)), 0, header.X, header.Y, DragDropEffects.Move, DragDropEffects.Move))
        AssertListed("b.ts", "a.ts")
    End Sub

    <Fact>
    Public Sub StartRunsTheFixerOnEachFile()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        Dim shown As New List(Of String)
        Dim t As New Timer() With {.Interval = 50}
        ' Samples the caption every 50 ms; ticks fire only while the run pumps messages, and one
        ' sample must end in %.
        AddHandler t.Tick, Sub() shown.Add(form.Button5.Text)
        t.Start()
        form.Button5.PerformClick()
        t.Stop()

        For i As Integer = 0 To 1
            Assert.Equal("PCR,PTS,DTS 更新完了 100%", form.DataGridView2(1, i).Value)
            Assert.Matches("^\d\d:\d\d:\d\d$", form.DataGridView2(2, i).Value)
            Assert.Matches("^\d\d:\d\d:\d\d$", form.DataGridView2(3, i).Value)
        Next
        ' Each output file is expected to hold exactly the bytes of its input.
        Assert.Equal(File.ReadAllBytes(F("a.ts")), File.ReadAllBytes(F("a.000.ts")))
        Assert.Equal(File.ReadAllBytes(F("b.ts")), File.ReadAllBytes(F("b.000.ts")))
        Assert.Contains(shown, Function(s) s.EndsWith("%"))
        Assert.Equal("開始", form.Button5.Text)
    End Sub

    <Fact>
    Public Sub AnErrorLineOfTheFixerTurnsItsRowRed()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        ' b.ts is deleted after being listed, so only its run fails while a.ts still completes.
        File.Delete(F("b.ts"))
        form.Button5.PerformClick()

        Assert.Equal("PCR,PTS,DTS 更新完了 100%", form.DataGridView2(1, 0).Value)
        Assert.StartsWith("入力ファイルを読めません", form.DataGridView2(1, 1).Value, StringComparison.Ordinal)
        Assert.Equal(Color.Red, form.DataGridView2(1, 1).Style.ForeColor)
    End Sub

    <Fact>
    Public Sub AFixerThatCannotStartStopsTheBatch()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        ' PATH points at dir, where no fixer exists, so starting it fails; Finally restores PATH
        ' even if the click throws.
        Environment.SetEnvironmentVariable("PATH", dir)
        Try
            form.Button5.PerformClick()
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try

        ' The batch stops at its first row: that row names TsTimeKeeper.exe in red, row 1 stays
        ' empty and Button1 is enabled.
        Assert.Contains("TsTimeKeeper.exe", CStr(form.DataGridView2(1, 0).Value))
        Assert.Equal(Color.Red, form.DataGridView2(1, 0).Style.ForeColor)
        Assert.Null(form.DataGridView2(1, 1).Value)
        Assert.True(form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub ForceStopEndsTheFixerAndMarksTheRow()
        Open()
        DropFiles(form, F("a.ts"), F("b.ts"))
        Dim closable As Boolean = True
        Dim t As New Timer() With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' A percentage on the caption shows a fixer is running; force stop
                               ' is pressed then and ControlBox read straight after.
                               If form.Button5.Text.EndsWith("%") Then
                                   t.Stop()
                                   form.Button6.PerformClick()
                                   closable = form.ControlBox
                               End If
                           End Sub
        t.Start()
        form.Button5.PerformClick()

        ' 残りの行の実行中は閉じられない
        Assert.False(closable)
        ' The stopped row gets 強制終了 in red in column 3, while column 1 keeps the phase that was
        ' running.
        Assert.Equal("強制終了", form.DataGridView2(3, 0).Value)
        Assert.Equal(Color.Red, form.DataGridView2(3, 0).Style.ForeColor)
        Assert.Matches("^(PAT,PMT,GOP,PCR 検索中|PCR,PTS,DTS 更新中)$", form.DataGridView2(1, 0).Value)
        Assert.Empty(Process.GetProcessesByName("TsTimeKeeper"))
    End Sub

    <Fact>
    Public Sub SettingsDialogSetsTheFolders()
        Dim outDir As String = F("sub")
        Open()
        DropFiles(form, F("a.ts"))

        Answer(Sub(d)
                   CType(d, Form2).TextBox2.Text = outDir
                   Click(d, "OK")
               End Sub)
        ' OK with a new output folder must set dstPath and rename the listed output to
        ' sub\a.000.ts at once.
        form.入出力設定ToolStripMenuItem.PerformClick()
        Assert.Equal(outDir, dstPath)
        Assert.Equal({outDir & "\a.000.ts"}, Names(form.DataGridView2))

        Answer(Sub(d)
                   CType(d, Form2).TextBox2.Text = ""
                   Click(d, "キャンセル")
               End Sub)
        form.入出力設定ToolStripMenuItem.PerformClick()
        Assert.Equal(outDir, dstPath)

        Answer(Sub(d)
                   Assert.Equal(outDir, CType(d, Form2).TextBox2.Text)
                   CType(d, Form2).TextBox1.Text = dir
                   Click(d, "OK")
               End Sub)
        ' This dialog must open on the folder saved by the first; setting the input folder empties
        ' the source list.
        form.入出力設定ToolStripMenuItem.PerformClick()
        Assert.Equal(dir, srcPath)
        Assert.Empty(Names(form.DataGridView1))
    End Sub

    <Fact>
    Public Sub VersionMessage()
        Open()
        Dim message As String = Nothing
        Answer(Sub(d)
                   ' The message text is read from a non-public msgbox_text field of the dialog's
                   ' type before the dialog is closed.
                   message = d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d)
                   d.Close()
               End Sub)
        form.バージョン情報ToolStripMenuItem.PerformClick()

        Assert.Equal("    TsTimeKeeperGUI" & vbCrLf & "       Ver3.4.15.2", message)
    End Sub

    <Fact>
    Public Sub FoldersAreSavedOnCloseAndReadBack()
        Open()
        srcPath = dir
        dstPath = F("sub")
        ' Closing saves the folders and a new Form1 reads them back; clearing them between shows
        ' they come from the file.
        form.Close()
        srcPath = Nothing
        dstPath = Nothing
        Open()
        Assert.Equal(dir, srcPath)
        Assert.Equal(F("sub"), dstPath)

        ' フォルダがなくなっていれば空で読み込む
        srcPath = F("gone\in")
        ' One path uses a backslash and one a slash, so both separators are covered.
        dstPath = F("gone/out")
        form.Close()
        Open()
        Assert.Equal("", srcPath)
        Assert.Equal("", dstPath)
    End Sub

    <Fact>
    Public Sub ResizingGrowsTheGridsAndMovesTheButtons()
        Open()
        Dim gridWidth As Integer = form.DataGridView1.Width
        Dim gridHeight As Integer = form.DataGridView1.Height
        Dim button5 As Point = form.Button5.Location
        form.Size = form.Size + New Size(200, 100)

        Dim dw As Integer = form.DataGridView1.Width - gridWidth
        Dim dh As Integer = form.DataGridView1.Height - gridHeight
        Assert.True(dw > 100 AndAlso dh > 30)
        Assert.Equal(form.DataGridView1.Width, form.DataGridView2.Width)
        ' Button5 must move by dw across and 2 × dh down, e.g. dw 200 and dh 40 move it by (200,
        ' 80).
        Assert.Equal(button5 + New Size(dw, 2 * dh), form.Button5.Location)
    End Sub

End Class
