' Runs the external TsTimeKeeper.exe once for each .ts file in a list and shows its console output
' live. DataGridView1 holds the source paths and their last-write times. DataGridView2 is kept
' row-for-row parallel to it and holds the derived output path, the status text and the start and
' end times. Files arrive from pickers, drag and drop or the command line, and all of them pass
' through setFilesToDataGridView. Button5 starts the process for each row and hands stdout and
' stderr to two threads. Those threads pass each character to the UI thread through Invoke, where
' a CR/LF state machine shared through Push, List1Index and dgvRowIndex builds ListBox1 lines.
' srcPath and dstPath are saved with BinaryFormatter when the form closes and restored through
' SettingsBinder when it loads.
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading

Public Class Form1

#Region "Variable"

    ''' <summary>
    ''' Column width floors in pixels. DataGriedViewScrollBWidth (20) serves two purposes: it is the
    ''' scrollbar allowance in width sums, and it is the minimum row count both grids are padded to.
    ''' </summary>
    Private Const DataGriedViewColum0Width As Integer = 362
    Private Const DataGriedViewColum1Width As Integer = 112
    Private Const DataGriedViewColum2Width As Integer = 82
    Private Const DataGriedViewColum3Width As Integer = 82
    Private Const DataGriedViewScrollBWidth As Integer = 20

    ''' <summary>
    ''' Toggles between 1 and 2 on each header click and is cast to SortOrder for CustomComparer, so
    ''' the first click gives 1.
    ''' </summary>
    Private _sorder As Integer = 0  '並び替え用

    ''' <summary>
    ''' True for as long as the Button5 row loop is running. Button5, header sorting and the
    ''' settings menu return early while it is set, and Button6 uses it to decide whether to
    ''' re-enable the close box.
    ''' </summary>
    Dim bIsExecute As Boolean

    ''' <summary>
    ''' delegateを保持するメンバ変数(Button5.Text書込み)
    ''' </summary>
    Private WriteButton5TextInstance As WriteButton5TextDelegate = New WriteButton5TextDelegate(AddressOf WriteButton5Text)

    ''' <summary>
    ''' delegateを保持するメンバ変数(DataGridView2書込み)
    ''' </summary>
    Private WriteDataGridView2Instance As WriteDataGridView2Delegate = New WriteDataGridView2Delegate(AddressOf WriteDataGridView2)

    ''' <summary>
    ''' delegateを保持するメンバ変数(DataGridView2文字色変更)
    ''' </summary>
    Private ForeColorDataGridView2Instance As ForeColorDataGridView2Delegate = New ForeColorDataGridView2Delegate(AddressOf ForeColorDataGridView2)

    ''' <summary>
    ''' delegateを保持するメンバ変数(ListBox1書込み)
    ''' </summary>
    Private WriteListBox1Instance As WriteListBoxDelegate = New WriteListBoxDelegate(AddressOf WriteListBox1)

    ''' <summary>
    ''' delegateを保持するメンバ変数(ListBox1書込み)
    ''' </summary>
    Private WriteListBox1ErrorInstance As WriteListBoxErrorDelegate = New WriteListBoxErrorDelegate(AddressOf WriteListBox1Error)

    ''' <summary>
    ''' Row being processed by Button5. The output handlers and Button6 write into this row of
    ''' DataGridView2.
    ''' </summary>
    Private dgvRowIndex As Integer
    Private ItemWidth As Integer
    ''' <summary>
    ''' A rectangle of the system drag size centred on the mouse-down point. A row drag starts only
    ''' after the pointer leaves it, and Rectangle.Empty means the press was not on a row.
    ''' </summary>
    Private dragBoxFromMouseDown As Rectangle
    Private rowIndexFromMouseDown As Integer
    Private rowIndexOfItemUnderMouseToDrop As Integer
    Private listRowIndexSelect As New List(Of Integer)

    ''' <summary>
    ''' Index of the ListBox1 item that incoming characters overwrite. Each committed line appends
    ''' an empty item and advances this index to it.
    ''' </summary>
    Dim List1Index As Integer = 0   'ListBox1書込み位置
    ''' <summary>
    ''' Set to 13 when a CR arrives. If the next character is LF, the line is ended and a new item
    ''' is started. If it is any other character, the current item is overwritten in place, as a
    ''' console carriage return would do. Both the stdout and the stderr handlers share this value.
    ''' </summary>
    Dim Push As Byte
    ''' <summary>
    ''' Separate line buffers for stdout characters, whole strings, stderr characters and stderr
    ''' strings, so that partial lines from one source do not mix into another.
    ''' </summary>
    Dim sTmp As New System.Text.StringBuilder
    Dim sTmpS As New System.Text.StringBuilder
    Dim sTmpE As New System.Text.StringBuilder
    Dim sTmpES As New System.Text.StringBuilder     ' To be ERROR
    ''' <summary>
    ''' Parallel to ListBox1.Items: one entry is added with every item. 0 is black, and 1 is set for
    ''' lines written by the error and string writers.
    ''' </summary>
    Dim ListColor As New List(Of Integer)       'ListBox1の文字色
    ''' <summary>
    ''' Set to 1 by the stdout watcher while it reads. The stderr watcher waits until this is back
    ''' at 0, so stderr text is written after all of stdout.
    ''' </summary>
    Dim stdIn As Integer = 0                    ' TsTimeKeeperに回す時は１
    ''' <summary>
    ''' strDGV is the status text meant for DataGridView2 column 1. strDGVSV is the last value
    ''' written there, so the cell and the column width are touched only when the status changes.
    ''' </summary>
    Dim strDGV As String = ""
    Dim strDGVSV As String = ""

#End Region

    ''' <summary>
    ''' MouseDown is attached here rather than with Handles. It records the drag start row used by
    ''' the two MouseMove handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler DataGridView1.MouseDown, AddressOf DataGridView1_MouseDown
    End Sub

#Region "Delegate"

    ''' <summary>
    ''' Button5.text書込み
    ''' </summary>
    ''' <param name="Value"></param>
    Public Delegate Sub WriteButton5TextDelegate(ByVal Value As String)

    ''' <summary>
    ''' DataGridView2書込み
    ''' </summary>
    ''' <param name="Value"></param>
    Public Delegate Sub WriteDataGridView2Delegate(ByVal i As Integer, ByVal Value As String)

    ''' <summary>
    ''' DataGridView2文字色変更
    ''' </summary>
    ''' <param name="Value"></param>
    Public Delegate Sub ForeColorDataGridView2Delegate(ByVal c As Integer, ByVal d As Integer, ByVal Value As Color)

    ''' <summary>
    ''' ListBox1書込み
    ''' </summary>
    ''' <param name="Value"></param>
    Public Delegate Sub WriteListBoxDelegate(ByVal Value As Integer)

    ''' <summary>
    ''' ListBox1書込み
    ''' </summary>
    ''' <param name="Value"></param>
    Public Delegate Sub WriteListBoxErrorDelegate(ByVal Value As Integer)

#End Region

#Region "TsTimeKeeper関連"

#Region "ボタン関連"

    ''' <summary>
    ''' フォルダ選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' SelectFolder starts in srcPath. An empty or null result means the dialog was cancelled
        ' and the grids are left as they were.
        Dim folder As String = SelectFolder(Me, srcPath)
        If String.IsNullOrEmpty(folder) Then
            Return
        End If

        ' Only the chosen folder is searched. The extension test below repeats the filter
        ' case-insensitively, so only files whose extension is exactly ".ts" get a row.
        Dim files As String() = IO.Directory.GetFiles(folder, "*.ts", IO.SearchOption.TopDirectoryOnly)

        Dim i As Integer
        ' Both grids are cleared, so a new folder replaces the list instead of adding to it. The
        ' index i moves only for accepted files, which keeps the rows contiguous from 0.
        DataGridView1.Rows.Clear()
        DataGridView2.Rows.Clear()

        '順番に取り出して処理
        i = 0
        For Each fileI In files
            '拡張子確認
            If (IO.Path.GetExtension(fileI).ToLower = ".ts") Then
                setFilesToDataGridView(i, fileI)
                i += 1
            End If
        Next

        '20行に満たない場合20行にする
        If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
            DataGridView1.RowCount = DataGriedViewScrollBWidth
            DataGridView2.RowCount = DataGriedViewScrollBWidth
        End If

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()

    End Sub

    ''' <summary>
    ''' ファイル選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' SelectFiles returns Nothing on cancel. Otherwise the chosen files replace the list,
        ' exactly as in the folder case.
        Dim files As String() = SelectFiles(srcPath)
        If files Is Nothing Then
            Return
        End If

        DataGridView1.Rows.Clear()
        DataGridView2.Rows.Clear()

        '順番に取り出して処理
        Dim i As Integer = 0
        For Each fileI In files

            '拡張子確認
            If (IO.Path.GetExtension(fileI).ToLower = ".ts") Then
                setFilesToDataGridView(i, fileI)
                i += 1
            End If
        Next

        '20行に満たない場合20行にする
        If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
            DataGridView1.RowCount = DataGriedViewScrollBWidth
            DataGridView2.RowCount = DataGriedViewScrollBWidth
        End If

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()

    End Sub

    ''' <summary>
    ''' 全クリア
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim i As Integer
        Dim colWidth As Integer

        ' The loop body runs RowCount-1 times and always removes index 0 from both grids. For 20
        ' rows it removes 19 and leaves one, and the RowCount assignment below pads back to 20
        ' empty rows.
        For i = 0 To DataGridView1.RowCount - 2
            DataGridView1.Rows.RemoveAt(0)
            DataGridView2.Rows.RemoveAt(0)
        Next

        ' Column 0 of DataGridView1 is reset to the grid width minus column 1 and the scrollbar
        ' allowance, which undoes any widening done for long paths.
        DataGridView1.Columns(0).Width = DataGridView1.Width - DataGridView1.Columns(1).Width - DataGriedViewScrollBWidth

        DataGridView2.Columns(1).Width = DataGriedViewColum1Width

        ' DataGridView2 column 0 takes what is left after the three fixed columns, but never less
        ' than 362. With a width of 700: 700-112-82-82-20 = 404, so 404 is used. With 600 the
        ' result is 304, so 362 is used.
        colWidth = DataGridView2.Width - DataGriedViewColum1Width - DataGriedViewColum2Width - DataGriedViewColum3Width - DataGriedViewScrollBWidth
        If colWidth < DataGriedViewColum0Width Then
            DataGridView2.Columns(0).Width = DataGriedViewColum0Width
        Else
            DataGridView2.Columns(0).Width = colWidth
        End If

        DataGridView1.RowCount = DataGriedViewScrollBWidth
        DataGridView2.RowCount = DataGriedViewScrollBWidth

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()

    End Sub

    ''' <summary>
    ''' 選択クリア
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' Nothing happens when no row is selected.
        If (DataGridView1.SelectedRows.Count < 1) Then
            Return
        End If

        For Each item As DataGridViewRow In DataGridView1.SelectedRows
            If (item.IsNewRow = False) Then
                ' The DataGridView2 row is removed by item.Index before the DataGridView1 row.
                ' Removing a row detaches it and its Index no longer points at the grid, and
                ' removing in this order keeps the two grids aligned.
                DataGridView2.Rows.RemoveAt(item.Index)
                DataGridView1.Rows.Remove(item)
            End If
        Next

        '幅決めのテスト表示
        Dim g As Graphics = Graphics.FromHwnd(DataGridView1.Handle)
        Dim f As New StringFormat

        Dim maxWidth As Integer = DataGriedViewColum0Width
        Dim maxWidth2 As Integer = DataGriedViewColum0Width
        Dim maxWidth3 As Integer = DataGriedViewColum1Width
        Dim cellWidth As Integer
        Dim i As Integer

        For i = 0 To DataGridView1.Rows.Count - 1
            ' Passing Integer.MaxValue as the layout width stops wrapping, so MeasureString
            ' returns the single-line width of the text.
            cellWidth = CInt(g.MeasureString(DataGridView1(0, i).Value, DataGridView1.Font, Integer.MaxValue, f).Width)
            If (maxWidth < cellWidth) Then
                maxWidth = cellWidth
            End If
            cellWidth = CInt(g.MeasureString(DataGridView2(0, i).Value, DataGridView2.Font, Integer.MaxValue, f).Width)
            If (maxWidth2 < cellWidth) Then
                maxWidth2 = cellWidth
            End If
            cellWidth = CInt(g.MeasureString(DataGridView2(1, i).Value, DataGridView2.Font, Integer.MaxValue, f).Width)
            If (maxWidth3 < cellWidth) Then
                maxWidth3 = cellWidth
            End If
        Next

        ' Only when the columns overflow the grid: DataGridView1 column 0 is narrowed to the
        ' available width, and only if the widest path still fits in it.
        If (DataGridView1.Width < DataGridView1.Columns(0).Width + DataGridView1.Columns(1).Width + DataGriedViewScrollBWidth) Then
            cellWidth = DataGridView1.Width - DataGridView1.Columns(1).Width - DataGriedViewScrollBWidth
            If (maxWidth < cellWidth) Then
                DataGridView1.Columns(0).Width = cellWidth
            End If
        End If

        ' DataGridView2 column 1 is sized first, to the larger of the available width and its
        ' widest text. Column 0 is then computed from the width left after the new column 1, so
        ' the order of these two steps matters.
        If (DataGridView2.Width < DataGridView2.Columns(0).Width + DataGridView2.Columns(1).Width + DataGridView2.Columns(2).Width + DataGridView2.Columns(3).Width + DataGriedViewScrollBWidth) Then
            cellWidth = DataGridView2.Width - DataGridView2.Columns(0).Width - DataGridView2.Columns(2).Width - DataGridView2.Columns(3).Width - DataGriedViewScrollBWidth
            If (maxWidth3 < cellWidth) Then
                DataGridView2.Columns(1).Width = cellWidth
            Else
                DataGridView2.Columns(1).Width = maxWidth3
            End If

            cellWidth = DataGridView2.Width - DataGridView2.Columns(1).Width - DataGridView2.Columns(2).Width - DataGridView2.Columns(3).Width - DataGriedViewScrollBWidth
            If (maxWidth2 < cellWidth) Then
                DataGridView2.Columns(0).Width = cellWidth
            Else
                DataGridView2.Columns(0).Width = maxWidth2
            End If
        End If

        If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
            DataGridView1.RowCount = DataGriedViewScrollBWidth
            DataGridView2.RowCount = DataGriedViewScrollBWidth
        End If

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()

    End Sub

    ''' <summary>
    ''' 開始
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        ' Application.DoEvents in the wait loop below keeps processing clicks, so without this
        ' flag a second click could start a nested run over the same rows.
        If (bIsExecute = True) Then      'Button5クリックイベントの多重実行阻止
            Return
        End If

        ' A first row without a source path means the list is empty and no run starts.
        If (String.IsNullOrEmpty(DataGridView1(0, 0).Value)) Then
            bIsExecute = False
            Return
        End If

        bIsExecute = True   'Button5クリックイベントの多重実行阻止

        Me.ControlBox = False   '×ボタン禁止中

        ' The buttons that add, clear or remove rows are disabled because the loop works by row
        ' index. Button6 stays enabled so a running conversion can be stopped.
        Button1.Enabled = False
        Button2.Enabled = False
        Button4.Enabled = False
        Button3.Enabled = False

        ' Opens a fresh output line. The ListColor entry is added with it so both lists keep the
        ' same length.
        ListBox1.Items.Add("")
        ListColor.Add(0)    '黒

        Dim dstFile As String
        Dim p As Process
        Dim psi As New ProcessStartInfo()
        p = New Process

        ' UseShellExecute must be False for stdout and stderr to be redirected. CreateNoWindow
        ' hides the console.
        psi.FileName = "TsTimeKeeper.exe"
        psi.RedirectStandardInput = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True

        psi.UseShellExecute = False
        psi.CreateNoWindow = True

        ' A row is run only when it has a source path and its output path has a directory part.
        ' The padding rows fail the first test and are skipped.
        For i As Integer = 0 To DataGridView1.RowCount - 1
            'コマンド実行
            If (Not String.IsNullOrEmpty(DataGridView1(0, i).Value) And Not String.IsNullOrEmpty(System.IO.Path.GetDirectoryName(DataGridView2(0, i).Value))) Then
                ' Set before the process starts, because the character handlers and Button6 use it
                ' to find the DataGridView2 row to update.
                dgvRowIndex = i     ' Button4有効対策
                Dim srcFile As String = DataGridView1(0, i).Value
                dstFile = DataGridView2(0, i).Value
                ' Moves the highlight from the previous row to the current one in both grids, so
                ' the row being converted stays visible.
                If (0 < i) Then
                    DataGridView1.Rows(i - 1).Selected = False
                    DataGridView2.Rows(i - 1).Selected = False
                End If
                DataGridView1.Rows(i).Selected = True
                DataGridView2.Rows(i).Selected = True

                Button5.ForeColor = Color.DarkRed
                Button5.Image = My.Resources.ajax_loader_2

                Try
                    ' Each path is wrapped in double quotes, so paths containing spaces reach the
                    ' exe as single arguments: "src" "dst".
                    psi.Arguments = """" & srcFile & """ """ & dstFile & """"

                    p = Process.Start(psi)

                    ' Called on the UI thread, Invoke runs WriteListBox1 directly. Sending 13 and
                    ' then 10 commits any partial line and starts a new ListBox1 item for this
                    ' file's output.
                    Me.Invoke(WriteListBox1Instance, New Object() {13})
                    Me.Invoke(WriteListBox1Instance, New Object() {10})

                    ' stdout and stderr are read on separate threads. The stdout watcher is
                    ' started first, and it sets stdIn, which makes the stderr watcher hold back.
                    Dim standardOutputWatcher As Thread = New Thread(AddressOf standardOutputWatcherThread)
                    standardOutputWatcher.Start(p.StandardOutput)

                    Dim standardErrorWatcher As New Thread(AddressOf standardErrorWatcherThread)
                    standardErrorWatcher.Start(p.StandardError)

                    ' Only the stderr watcher is awaited, and it ends after the stdout watcher
                    ' clears stdIn. The watchers' Invoke calls block until the UI thread handles
                    ' them, so DoEvents must keep pumping messages here; a plain blocking wait
                    ' would stall both sides.
                    While (standardErrorWatcher.IsAlive)
                        Thread.Sleep(1)     '待ち時間1msec
                        Application.DoEvents()
                    End While

                    Thread.Sleep(20)

                    ' Releases the process handle after each row, so one Process object is not
                    ' reused across files.
                    p.Close()
                    p.Dispose()
                    p = Nothing

                Catch ex As Exception

                    ' The trailing CR LF makes WriteListBox1ErrorString commit the message at once
                    ' as a completed error line, which is also shown in red in DataGridView2. Exit
                    ' For then skips every remaining row.
                    WriteListBox1ErrorString(vbCrLf & ex.Message & vbCrLf)

                    p?.Close()
                    p?.Dispose()
                    p = Nothing

                    Exit For

                End Try

            End If


        Next

        ' Reached both after the last row and after Exit For, so the buttons, the selection and
        ' the close box are always restored once the loop ends.
        Button5.Image = Nothing
        Button5.ForeColor = Color.Black
        Button5.Text = "開始"

        Button1.Enabled = True
        Button2.Enabled = True
        Button4.Enabled = True
        Button3.Enabled = True

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()

        Me.ControlBox = True    '×ボタン許可

        bIsExecute = False      'Button5クリックイベントの多重実行許可

    End Sub


    ''' <summary>
    ''' 強制終了
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Stays 0 unless a matching process is found. When several entries match, the last one in
        ' the snapshot wins, because each match overwrites it.
        Dim ProcId As Integer

        ' プロセスエントリ
        Dim PE32 As PROCESSENTRY32 = Nothing

        ' プロセスリストのスナップショットを取得する
        Dim snap As Long
        ' -1 is the invalid-handle result of the snapshot call, so the method stops before any
        ' entry is read.
        snap = CreateToolhelp32Snapshot(2, 0)   ' TH32CS_SNAPPROCESS
        If (snap = -1) Then
            MsgBox("スナップショットの取得は失敗")
            Exit Sub
        End If

        ' プロセスエントリの大きさをセットしてから取得する
        PE32.dwSize = Marshal.SizeOf(PE32)

        ' プロセスリストの先頭のプロセスを取得する
        If (Process32First(snap, PE32) <> 0) Then
            ' プロセスを取得
            Dim peFile As String
            Do
                peFile = PE32.szExeFile

                ' Case-insensitive substring test on the executable name of each snapshot entry.
                If (0 <= peFile.IndexOf("TsTimeKeeper.exe", StringComparison.OrdinalIgnoreCase)) Then

                    ProcId = PE32.th32ProcessID

                End If
            Loop While (Not Process32Next(snap, PE32) = 0)
        Else
            MsgBox("プロセスエントリの取得は失敗")
            Exit Sub
        End If

        ' スナップショットのハンドルを解放する
        CloseHandle(snap)

        ProcessTerminate(ProcId)

        ' After one second, column 3 of the current row is shown as terminated in red. Button6 can
        ' run in the middle of a Button5 run only because the DoEvents loop keeps processing
        ' clicks.
        Thread.Sleep(1000)
        ForeColorDataGridView2(3, dgvRowIndex, Color.Red)
        DataGridView2(3, dgvRowIndex).Value = "強制終了"

        ' While the Button5 loop is still running, the close box stays off.
        Me.ControlBox = Not bIsExecute    '×ボタンは残りの行が終わるまで禁止


    End Sub

#End Region

#Region "DataGridVew1並び替え"


    ''' <summary>
    ''' Starts a row drag only while the left button is held and the pointer has left the drag box
    ''' recorded on mouse-down. The row under that mouse-down is passed as the drag data with the
    ''' Move effect.
    ''' </summary>
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        If ((e.Button And MouseButtons.Left) = MouseButtons.Left _
           AndAlso (dragBoxFromMouseDown <> Rectangle.Empty _
           And Not dragBoxFromMouseDown.Contains(e.X, e.Y))) Then

            DataGridView1.DoDragDrop(
                DataGridView1.Rows(rowIndexFromMouseDown),
                DragDropEffects.Move)
        End If
    End Sub

    Private Sub DataGridView1_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick

        If (bIsExecute = True) Then      'Button5クリックイベントの多重実行阻止
            Return
        End If

        Dim i As Integer
        Dim j As Integer
        Dim n As Integer

        j = 0
        ' Compacts the grid first by removing rows whose path cell is empty, stopping at the
        ' new-row placeholder. VB evaluates the For limit once. After a removal, i is stepped back
        ' so that the row shifted into the same index is checked next, while n counts the rows
        ' that remain.
        n = DataGridView1.RowCount
        For i = 0 To n - 1
            If (DataGridView1.NewRowIndex = i) Then
                Exit For
            End If
            If (String.IsNullOrEmpty(DataGridView1(0, i).Value)) Then
                DataGridView1.Rows.RemoveAt(j)
                n -= 1
                i -= 1
            Else
                j += 1
            End If
        Next

        ' Trims the grid to the surviving rows, so the blank padding does not take part in the
        ' sort.
        DataGridView1.RowCount = n

        If (Me._sorder = 1) Then
            Me._sorder = 2 '降順
        Else
            Me._sorder = 1 '昇順
        End If
        ' Each click reverses the direction. CustomComparer receives 1 or 2 cast to SortOrder.
        DataGridView1.Sort(New CustomComparer(CType(Me._sorder, SortOrder)))

        If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
            DataGridView1.RowCount = DataGriedViewScrollBWidth
        End If

        ' DataGridView2 is rebuilt to the new row count and its output paths are recomputed from
        ' the sorted sources, which keeps the two grids aligned. Earlier status and times in it
        ' are lost.
        DataGridView2.Rows.Clear()      ' 行全部削除
        DataGridView2.RowCount = DataGridView1.RowCount

        setFilesFromDataGriedVew1()

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()
    End Sub

    '並び替え

    Private Sub DataGridView1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DataGridView1.DragDrop

        ' Two kinds of drop reach here: a DataGridViewRow from an internal drag, which reorders
        ' the list, or a file list from Explorer, which adds files.
        If (e.Data.GetDataPresent(GetType(DataGridViewRow))) Then

            listRowIndexSelect.Clear()
            For Each row As DataGridViewRow In DataGridView1.Rows
                If (True = row.Selected) Then
                    listRowIndexSelect.Add(row.Index)
                End If
            Next

            ' HitTest expects client coordinates, so the screen point is converted first. RowIndex
            ' is -1 when the drop is not over a row.
            Dim clientPoint As Point = DataGridView1.PointToClient(New Point(e.X, e.Y))
            rowIndexOfItemUnderMouseToDrop =
                DataGridView1.HitTest(clientPoint.X, clientPoint.Y).RowIndex

            ' DragOver sets Move on every pass, and that value replaces what DragEnter set, so
            ' this test is decided mainly by whether the drop landed on a row.
            If (e.Effect = DragDropEffects.Move AndAlso rowIndexOfItemUnderMouseToDrop <> -1) Then

                Dim rowToMove As DataGridViewRow =
                    CType(e.Data.GetData(GetType(DataGridViewRow)),
                        DataGridViewRow)

                ' The source row is removed first and the same row object is then inserted at the
                ' target index. The target index therefore applies to the list after the removal.
                DataGridView1.Rows.RemoveAt(rowIndexFromMouseDown)
                DataGridView1.Rows.Insert(rowIndexOfItemUnderMouseToDrop, rowToMove)

            End If

            ' Rebuilds DataGridView2 in the new order, in the same way as after sorting.
            DataGridView2.Rows.Clear()      ' 行全部削除
            DataGridView2.RowCount = DataGridView1.RowCount

            setFilesFromDataGriedVew1()

            DataGridView1.ClearSelection()
            DataGridView2.ClearSelection()

        ElseIf (e.Data.GetDataPresent(DataFormats.FileDrop)) Then

            Dim fs As String() = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

            Dim i As Integer
            ' Finds the first row with an empty path; if every row is filled, i ends at RowCount.
            ' Dropped files are written from there on. Example: 3 files in 20 padded rows give i =
            ' 3, and the first drop adds row 3 while RowCount becomes 21.
            For i = 0 To DataGridView1.RowCount - 1
                If (String.IsNullOrEmpty(DataGridView1(0, i).Value)) Then
                    Exit For
                End If
            Next

            For Each fileI In fs
                '拡張子確認
                If (IO.Path.GetExtension(fileI).ToLower = ".ts") Then
                    setFilesToDataGridView(i, fileI)
                    i += 1
                End If
            Next

            '20行に満たない場合20行にする
            If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
                DataGridView1.RowCount = DataGriedViewScrollBWidth
                DataGridView2.RowCount = DataGriedViewScrollBWidth
            End If

            DataGridView1.ClearSelection()
            DataGridView2.ClearSelection()
        End If

    End Sub


    '並び替え
    Private Sub DataGridView1_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DataGridView1.DragEnter
        ' Only file drops are accepted on entry. DragOver then sets the effect for every move.
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    Private Sub DataGridView1_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DataGridView1.DragOver
        e.Effect = DragDropEffects.Move
    End Sub

    '並び替え(ドラッグ開始位置の記録)
    Private Sub DataGridView1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ' Records the row under the press and a drag box centred on the press point. With a 4x4
        ' drag size at (100,50) the box is (98,48,4,4). A press outside every row clears the box
        ' so no drag can start.
        rowIndexFromMouseDown = DataGridView1.HitTest(e.X, e.Y).RowIndex
        If (rowIndexFromMouseDown <> -1) Then
            Dim dragSize As Size = SystemInformation.DragSize
            dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width \ 2), e.Y - (dragSize.Height \ 2)), dragSize)
        Else
            dragBoxFromMouseDown = Rectangle.Empty
        End If
    End Sub

    '並び替え
    Private Sub DataGridView1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseMove
        ' The same drag-start rule as the cell-level handler, for moves outside cells.
        If ((e.Button And MouseButtons.Left) = MouseButtons.Left _
            AndAlso (dragBoxFromMouseDown <> Rectangle.Empty _
               And Not dragBoxFromMouseDown.Contains(e.X, e.Y))) Then

            DataGridView1.DoDragDrop(
                DataGridView1.Rows(rowIndexFromMouseDown),
                DragDropEffects.Move)
        End If
    End Sub


#End Region

#Region "ファイルのドラック＆ドロップ"

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '終了時に設定を保存する
        '保存するファイル名
        Dim fileName As String = Application.StartupPath + "\TsTKsettings.config"

        '書き込むファイルが既に存在している場合は、上書きする
        Dim saveSettings As New Settings()

        Dim bf As New BinaryFormatter()
        ' FileMode.Create creates the file or truncates it, so each close writes a fresh copy
        ' holding only srcPath and dstPath.
        Dim fs As New FileStream(fileName, FileMode.Create)

        '設定データの書き込み

        saveSettings.srcPath = srcPath
        saveSettings.dstPath = dstPath

        bf.Serialize(fs, saveSettings)
        fs.Close()

    End Sub


    Private Sub Form1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop

        ' Files dropped on the form itself replace the whole list. Drops on DataGridView1 append
        ' instead.
        Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        Dim fileI As String

        DataGridView1.Rows.Clear()      ' 行全部削除
        DataGridView2.Rows.Clear()      ' 行全部削除

        Dim i As Integer
        i = 0
        ' An empty drop only clears the grids and pads them.
        If (0 < files.Length) Then
            For Each fileI In files
                '拡張子確認
                If (IO.Path.GetExtension(fileI).ToLower = ".ts") Then
                    setFilesToDataGridView(i, fileI)
                    i += 1
                End If
            Next
        End If

        '20行に満たない場合20行にする
        If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
            DataGridView1.RowCount = DataGriedViewScrollBWidth
            DataGridView2.RowCount = DataGriedViewScrollBWidth
        End If

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()


    End Sub


    Private Sub Form1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter

        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy

        Else
            e.Effect = DragDropEffects.None
        End If


    End Sub

#End Region

#Region "イベント"

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        '設定ファイルの読み込み
        Dim fileName As String = Application.StartupPath + "\TsTKsettings.config"

        If (File.Exists(fileName)) Then
            Dim loadSettings As New Settings()
            Dim bf As New BinaryFormatter()
            ' SettingsBinder restricts deserialization to types found in the assembly that defines
            ' Settings. Any other type throws SerializationException, which is caught below.
            bf.Binder = New SettingsBinder()
            Dim fs As New FileStream(fileName, FileMode.Open)

            '設定データの読み込み(壊れていれば空の設定)
            Try
                ' On a SerializationException the empty Settings created above is kept. Finally
                ' closes the stream in every case.
                loadSettings = CType(bf.Deserialize(fs), Settings)
            Catch ex As SerializationException
            Finally
                fs.Close()
            End Try

            srcPath = loadSettings.srcPath
            dstPath = loadSettings.dstPath

            loadSettings = Nothing

            'パスがないときにはからにする
            If Not String.IsNullOrEmpty(srcPath) AndAlso _
               Not Directory.Exists(Path.GetDirectoryName(srcPath)) Then
                srcPath = ""
            End If

            If Not String.IsNullOrEmpty(dstPath) AndAlso _
               Not Directory.Exists(Path.GetDirectoryName(dstPath)) Then
                dstPath = ""
            End If

        Else
            srcPath = ""
            dstPath = ""

        End If

        '初期設定

        DataGridView1.DefaultCellStyle.SelectionBackColor = SystemColors.InactiveCaption   'グレー
        DataGridView2.DefaultCellStyle.SelectionBackColor = SystemColors.InactiveCaption   'グレー
        DataGridView1.DefaultCellStyle.SelectionForeColor = Color.Black                    '黒
        DataGridView2.DefaultCellStyle.SelectionForeColor = Color.Black                    '黒

        DataGridView1.Rows.Clear()      ' 行全部削除
        DataGridView2.Rows.Clear()      ' 行全部削除

        'パラメータ制御

        'パラメータはファイルのみ可（フォルダは弾く）

        Dim MyCommandArgs As String()

        ' コマンドライン引数の取得
        MyCommandArgs = System.Environment.GetCommandLineArgs()

        Dim i As Integer
        Dim cnt As Integer

        i = 0
        cnt = 0

        If (1 < MyCommandArgs.Length) Then
            For Each Argument In MyCommandArgs

                If (0 < i) Then
                    If (IO.Path.GetExtension(Argument).ToLower = ".ts") Then
                        setFilesToDataGridView(cnt, Argument)
                        cnt += 1
                    End If
                End If
                i = i + 1
            Next
        End If

        '20行に満たない場合20行にする
        If (DataGridView1.RowCount < DataGriedViewScrollBWidth) Then
            DataGridView1.RowCount = DataGriedViewScrollBWidth
            DataGridView2.RowCount = DataGriedViewScrollBWidth
        End If

        DataGridView1.ClearSelection()
        DataGridView2.ClearSelection()


    End Sub

#Region "リサイズ"

    Private Sub Form1_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize

        Dim w As Integer
        Dim h As Integer

        ' Redrawing on resize is suspended while widths and positions change, and turned back on
        ' at the end.
        Me.ResizeRedraw = False

        If (597 < Me.Width) Then

            ' w is the extra width to hand out. Example: form width 800 and grid width 600 give w
            ' = 800-600-103 = 97. Both grids grow by w and the right-hand buttons shift by w.
            w = Me.Width - DataGridView1.Width - 103

            DataGridView1.Width += w
            DataGridView2.Width += w

            ' Column 0 is stretched only when the resulting width would exceed the 362 floor.
            ' Otherwise it keeps its current width.
            If (DataGriedViewColum0Width < DataGridView1.Width - 132) Then
                DataGridView1.Columns(0).Width = DataGridView1.Width - DataGriedViewColum1Width - DataGriedViewScrollBWidth
            End If

            If (DataGriedViewColum0Width < DataGridView2.Width - (DataGridView2.Columns(1).Width + DataGriedViewColum2Width + DataGriedViewColum3Width + DataGriedViewScrollBWidth)) Then
                DataGridView2.Columns(0).Width = DataGridView2.Width - (DataGridView2.Columns(1).Width + DataGridView2.Columns(2).Width + DataGridView2.Columns(3).Width + DataGriedViewScrollBWidth)
            End If

            Button1.Left += w
            Button2.Left += w
            Button3.Left += w
            Button4.Left += w
            Button5.Left += w

        End If

        If (496 < Me.Height) Then

            ' Half of the spare height goes to each grid. DataGridView1 grows by h, DataGridView2
            ' moves down and grows by h, and the bottom buttons move by 2h so they follow the
            ' lower grid. Example: 600-200-200-146 = 54, so h = 27.
            h = (Me.Height - DataGridView1.Height - DataGridView2.Height - 146) \ 2

            DataGridView1.Height += h

            DataGridView2.Top += h
            DataGridView2.Height += h
            Label2.Top += h

            Button3.Top += h
            Button4.Top += h
            Button5.Top += h * 2
            Button6.Top += h * 2

        End If

        Me.ResizeRedraw = True

    End Sub

#End Region

#Region "設定"

    Private Sub 入出力設定ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles 入出力設定ToolStripMenuItem.Click

        ' Settings cannot be changed during a run, because the output paths of the running rows
        ' would change.
        If (bIsExecute = True) Then      'Button5クリックイベントの多重実行阻止
            Return
        End If

        Dim oSrD As String
        Dim oDsD As String

        Dim settingsForm As New Form2
        ' The paths are copied before the dialog so that changes can be detected afterwards.
        oSrD = srcPath
        oDsD = dstPath
        settingsForm.ShowDialog(Me)
        settingsForm.Dispose()

        ' A changed source path clears the whole list through the Clear All handler.
        If (oSrD <> srcPath) Then
            Button3_Click(sender, e)

        End If

        ' A changed destination only recomputes the output paths. The source rows stay as they
        ' are.
        If (oDsD <> dstPath) Then

            setFilesFromDataGriedVew1()

            DataGridView1.ClearSelection()
            DataGridView2.ClearSelection()
        End If

    End Sub

#End Region

#Region "ヘルプ"

    Private Sub バージョン情報ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles バージョン情報ToolStripMenuItem.Click
        MsgBox("    TsTimeKeeperGUI" & vbCrLf & "       Ver3.4.15.2")
    End Sub

#End Region

#End Region

#End Region

#Region "Method"

    ''' <summary>
    ''' ソースパスのDataGriedView1からターゲットパスのDataGriedView2へ転送
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setFilesFromDataGriedVew1()

        ' For each non-empty source row: use dstPath, or the source's own folder when dstPath is
        ' empty, ensure a trailing backslash, then add the base name, ".000" and the original
        ' extension. Example: C:\tv\a.ts with empty dstPath gives C:\tv\a.000.ts; with dstPath
        ' D:\out it gives D:\out\a.000.ts. Only column 0 is written.
        Dim indx As Integer
        Dim src As String

        For indx = 0 To DataGridView1.RowCount - 1
            src = DataGridView1(0, indx).Value

            If (String.IsNullOrEmpty(src)) Then
                Continue For
            End If

            Dim topath As String = dstPath

            'パスが登録されていない場合
            If (String.IsNullOrEmpty(dstPath)) Then
                topath = System.IO.Path.GetDirectoryName(src)
            End If

            '末尾が\ではない場合
            If (topath.Substring(topath.Length - 1, 1) <> "\") Then
                topath = topath & "\"
            End If

            topath = topath & _
                     Path.GetFileNameWithoutExtension(src) & ".000" & System.IO.Path.GetExtension(src)

            DataGridView2(0, indx).Value = topath

        Next

    End Sub

    ''' <summary>
    ''' DataGridView1にファイルprint
    ''' </summary>
    ''' <param name="i">DataGridView1の行番号</param>
    ''' <param name="fileI">書き込むファイル名</param>
    ''' <remarks></remarks>
    Private Sub setFilesToDataGridView(ByVal i As Integer, ByVal fileI As String)

        ' Grows both grids by one row for each accepted file and writes at row i. Callers pass i
        ' counting up from the first free row, so that row exists after the increment.
        Dim g As Graphics = Graphics.FromHwnd(DataGridView1.Handle)
        Dim w As Integer
        Dim f As New StringFormat

        Dim toPath As String

        '拡張子確認
        If (IO.Path.GetExtension(fileI).ToLower = ".ts") Then
            DataGridView1.RowCount += 1
            DataGridView2.RowCount += 1

            DataGridView1(0, i).Value = fileI
            w = CInt(g.MeasureString(fileI, DataGridView1.Font, Integer.MaxValue, f).Width)
            ' Column 0 widens to fit the measured path but never narrows here. Button3 and Button4
            ' reset or shrink it.
            If (DataGridView1.Columns(0).Width < w) Then
                DataGridView1.Columns(0).Width = w
            End If

            ' Column 1 of DataGridView1 holds the file's last-write time.
            DataGridView1(1, i).Value = IO.File.GetLastWriteTime(fileI)

            toPath = dstPath

            'パスが登録されていない場合
            If (String.IsNullOrEmpty(dstPath)) Then
                toPath = System.IO.Path.GetDirectoryName(fileI)
            End If

            '末尾が\ではない場合
            If (toPath.Substring(toPath.Length - 1, 1) <> "\") Then
                toPath = toPath & "\"
            End If

            ' Output path rule: dstPath, or else the source folder, then name + ".000" +
            ' extension. setFilesFromDataGriedVew1 uses the same rule, and the two must stay in
            ' step.
            toPath = toPath & _
                     Path.GetFileNameWithoutExtension(fileI) & ".000" & System.IO.Path.GetExtension(fileI)

            DataGridView2(0, i).Value = toPath
            w = CInt(g.MeasureString(toPath, DataGridView2.Font, Integer.MaxValue, f).Width)
            If (DataGridView2.Columns(0).Width < w) Then
                DataGridView2.Columns(0).Width = w
            End If
        End If
    End Sub

#Region "Button5文字列阻止(Invoke)"

    ''' <summary>
    ''' ボタン文字列書込み(Invoke)
    ''' </summary>
    ''' <param name="Value">書込む文字列</param>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub WriteButton5Text(ByVal Value As String)
        Button5.Text = Value
    End Sub

#End Region

#Region "DataGridView2書込み阻止(Invoke)"

    ''' <summary>
    ''' DataGridView2書込み(Invoke)
    ''' </summary>
    ''' <param name="i">DataGridView2列位置</param>
    ''' <param name="Value">書込む文字列</param>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub WriteDataGridView2(ByVal i As Integer, ByVal Value As String)
        ' i is used as the row index. The column is always 1, the status column.
        DataGridView2(1, i).Value = Value
    End Sub

#End Region

#Region "ForeColorDataGridView2"

    Private Sub ForeColorDataGridView2(ByVal nCol As Integer, ByVal nRow As Integer, ByVal Value As Color)
        ' Colours a single DataGridView2 cell. The error writers use it to turn the status column
        ' red.
        DataGridView2(nCol, nRow).Style.ForeColor = Value
    End Sub

#End Region

#Region "TsProcess起動中、ほかの処理をpending"

    ''' <summary>
    ''' OutPut書込み
    ''' </summary>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub standardOutputWatcherThread(ByVal parameter As Object)
        ' Reads one character at a time, as an Integer code, and sends each to WriteListBox1
        ' through Invoke. Invoke waits for the UI thread, so characters are handled strictly in
        ' order.
        Dim reader = DirectCast(parameter, StreamReader)

        ' Tells the stderr watcher to wait until stdout has been fully read.
        stdIn = 1       'Error書込みをSleep
        Do While Not reader.EndOfStream()
            Me.Invoke(WriteListBox1Instance, reader.Read())

        Loop
        reader.Close()
        ' Cleared only after the stream ends and is closed, which releases the stderr watcher.
        stdIn = 0
        Return

    End Sub

    ''' <summary>
    ''' Error書込み
    ''' </summary>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub standardErrorWatcherThread(ByVal parameter As Object)
        Dim reader = DirectCast(parameter, StreamReader)

        ' Do…Loop While runs the body once before testing, so this sleeps at least 10 ms, then
        ' waits while the stdout watcher holds stdIn at 1.
        Do
            Thread.Sleep(10)
        Loop While (stdIn <> 0)

        Do While Not reader.EndOfStream

            ' Same character-by-character relay as for stdout, but to the error writer.
            Me.Invoke(WriteListBox1ErrorInstance, reader.Read())

        Loop
        reader.Close()
        Return

    End Sub

#End Region


#Region "ListBox1書込み(Invoke)"

    '#1行のバイト数

    ''' <summary>
    ''' ListBox1書込み
    ''' </summary>
    ''' <param name="Value">書込む文字列</param>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub WriteListBox1(ByVal Value As Integer)

        ' ItemWidth格納用  2014.02.26

        '幅決めのテスト表示
        Dim g As Graphics = Graphics.FromHwnd(DataGridView1.Handle)
        Dim f As New StringFormat

        ' CR/LF state machine fed one character at a time. 0 is ignored. 13 only sets Push. LF
        ' after CR ends the line. Any other character after a bare CR overwrites the current item
        ' in place, so progress lines redrawn with CR update one ListBox1 item instead of adding
        ' new ones.
        Select Case Value

            Case 0 'Null
            Case 13
                Push = 13
            Case 10
                If Push = 13 Then   '改行

                    ' Keeps the tail of the old text when the new line is shorter, as a console
                    ' overwrite would. Example: the item holds "50% done" and sTmp is "60%", so
                    ' Substring(3) adds " done" and the item becomes "60% done".
                    If sTmp.Length < ListBox1.Items.Item(List1Index).Length Then
                        sTmp.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmp.Length))
                    End If
                    ListBox1.Items.Item(List1Index) = sTmp.ToString
                    ListBox1.Items.Add("")
                    ListColor.Add(0)
                    Push = 0
                    List1Index = List1Index + 1

                    ' The committed line is checked for keywords. The start and end lines put
                    ' their text after the first five characters, trimmed, into columns 2 and 3 of
                    ' the current row. The completion line sets the status text.
                    If -1 < sTmp.ToString.IndexOf("開始時刻") Then
                        DataGridView2(2, dgvRowIndex).Value = sTmp.ToString.Substring(5).Trim
                    ElseIf -1 < sTmp.ToString.IndexOf("終了時刻") Then
                        DataGridView2(3, dgvRowIndex).Value = sTmp.ToString.Substring(5).Trim
                    ElseIf -1 < sTmp.ToString.IndexOf("更新完了") Then
                        strDGV = "PCR,PTS,DTS 更新完了 100%"
                    End If


                    ' Status column 1 is rewritten, and widened to fit, only when the status text
                    ' changed since the last write.
                    If Not strDGV.Equals(strDGVSV) Then
                        DataGridView2(1, dgvRowIndex).Value = strDGV
                        ItemWidth = CInt(g.MeasureString(strDGV, DataGridView2.Font, Integer.MaxValue, f).Width)
                        If (DataGridView2.Columns(1).Width < ItemWidth) Then
                            DataGridView2.Columns(1).Width = ItemWidth
                        End If
                        strDGVSV = strDGV
                    End If

                    sTmp.Remove(0, sTmp.Length)
                Else
                    ' A LF that does not follow a CR is kept as an ordinary character in the line.
                    sTmp.Append(ChrW(Value))
                End If
            Case Else
                ' A character after a bare CR: the pending text replaces the current item without
                ' adding a new one. Keyword lines put the progress text onto Button5 and set the
                ' status, and the buffer then restarts with this character.
                If Push = 13 Then           '以前  更新の残り改行

                    If sTmp.Length < ListBox1.Items.Item(List1Index).Length Then
                        sTmp.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmp.Length))
                    End If

                    ListBox1.Items.Item(List1Index) = sTmp.ToString

                    If -1 < sTmp.ToString.IndexOf("検索中") Then
                        Button5.Text = sTmp.ToString.Substring(20).Trim
                        strDGV = "PAT,PMT,GOP,PCR 検索中"

                    ElseIf -1 < sTmp.ToString.IndexOf("更新中") Then
                        Button5.Text = sTmp.ToString.Substring(16).Trim
                        strDGV = "PCR,PTS,DTS 更新中"
                    End If

                    If Not strDGV.Equals(strDGVSV) Then
                        DataGridView2(1, dgvRowIndex).Value = strDGV
                        ItemWidth = CInt(g.MeasureString(strDGV, DataGridView2.Font, Integer.MaxValue, f).Width)
                        If (DataGridView2.Columns(1).Width < ItemWidth) Then
                            DataGridView2.Columns(1).Width = ItemWidth
                        End If
                        strDGVSV = strDGV
                    End If
                    sTmp.Remove(0, sTmp.Length)
                    Push = 0            '1行終り＝改行であとはつづく
                End If

                sTmp.Append(ChrW(Value))
        End Select
        g.Dispose()
    End Sub

    ''' <summary>
    ''' ListBox1書込み
    ''' </summary>
    ''' <param name="Value">書込む文字列</param>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub WriteListBox1String(ByVal Value As String)
        '#1行のバイト数

        sTmpS.Append(Value)
        ' Works on whole strings and looks only at the last character of the accumulated buffer.
        ' An ending of CR LF commits the line and opens a new item. A CR alone overwrites the
        ' current item. Any other ending keeps accumulating.
        Select Case sTmpS(sTmpS.Length - 1)

            Case Chr(10)
                If sTmpS(sTmpS.Length - 2) = Chr(13) Then   '改行
                    sTmpS.Remove(sTmpS.Length - 2, 2)

                    If sTmpS.Length < ListBox1.Items.Item(List1Index).Length Then
                        sTmpS.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmpS.Length))
                    End If
                    ListBox1.Items.Item(List1Index) = sTmpS.ToString
                    ' Lines committed here are marked 1 in ListColor, unlike stdout lines, which
                    ' stay 0.
                    ListColor(List1Index) = 1

                    ListBox1.Items.Add("")
                    ListColor.Add(0)        '黒
                    List1Index = List1Index + 1         '次の位置

                    sTmpS.Remove(0, sTmpS.Length)       'Listsにコピーしたらクリア
                End If

            Case Chr(13)
                sTmpS.Remove(sTmpS.Length - 1, 1)

                If sTmpS.Length < ListBox1.Items.Item(List1Index).Length Then
                    sTmpS.Append(ListBox1.Items.Item(List1Index).ToString.Substring(sTmpS.Length))
                End If
                ListBox1.Items.Item(List1Index) = sTmpS.ToString
                ListColor(List1Index) = 1

                sTmpS.Remove(0, sTmpS.Length)       'Listsにコピーしたらクリア
        End Select
    End Sub

    ''' <summary>
    ''' ListBox1書込み(エラー)
    ''' </summary>
    ''' <param name="Value">書込む文字列</param>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub WriteListBox1Error(ByVal Value As Integer)
        '#1行のバイト数

        ' ItemWidth格納用  2014.02.26

        '幅表示用
        Dim g As Graphics = Graphics.FromHwnd(DataGridView1.Handle)
        Dim f As New StringFormat

        ' Same CR/LF state machine as WriteListBox1, but with its own buffer and no keyword
        ' checks. Every committed line is marked 1 in ListColor and also written in red into
        ' status column 1 of the current row, which is widened to fit.
        Select Case Value
            Case 0 'Null
            Case 13                     'OK
                Push = 13
            Case 10
                If Push = 13 Then   '改行

                    If sTmpE.Length < ListBox1.Items.Item(List1Index).Length Then
                        sTmpE.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmpE.Length))
                    End If
                    ListBox1.Items.Item(List1Index) = sTmpE.ToString
                    ListColor(List1Index) = 1
                    ListBox1.Items.Add("")      '追加
                    ListColor.Add(0)
                    Push = 0
                    List1Index = List1Index + 1         '次の位置

                    ForeColorDataGridView2(1, dgvRowIndex, Color.Red)
                    DataGridView2(1, dgvRowIndex).Value = sTmpE.ToString
                    ItemWidth = CInt(g.MeasureString(sTmpE.ToString, DataGridView2.Font, Integer.MaxValue, f).Width)
                    If (DataGridView2.Columns(1).Width < ItemWidth) Then
                        DataGridView2.Columns(1).Width = ItemWidth
                    End If

                    sTmpE.Remove(0, sTmpE.Length)       'Listsにコピーしたらクリア

                Else
                    sTmpE.Append(ChrW(Value))
                End If

            Case Else
                ' Overwrite after a bare CR: the item is replaced in place, with the old text's
                ' tail kept. The same text goes red into the status cell before the buffer
                ' restarts.
                If Push = 13 Then           '以前  更新の残り改行

                    If sTmpE.Length < ListBox1.Items.Item(List1Index).Length Then
                        sTmpE.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmpE.Length))
                    End If
                    ListBox1.Items.Item(List1Index) = sTmpE.ToString
                    ListColor(List1Index) = 1

                    ForeColorDataGridView2(1, dgvRowIndex, Color.Red)
                    DataGridView2(1, dgvRowIndex).Value = sTmpE.ToString
                    ItemWidth = CInt(g.MeasureString(sTmpE.ToString, DataGridView2.Font, Integer.MaxValue, f).Width)
                    If (DataGridView2.Columns(1).Width < ItemWidth) Then
                        DataGridView2.Columns(1).Width = ItemWidth
                    End If

                    sTmpE.Remove(0, sTmpE.Length)
                    Push = 0            '1行終り＝改行であとはつづく
                End If

                sTmpE.Append(ChrW(Value))

        End Select
        g.Dispose()
    End Sub

    ''' <summary>
    ''' ListBox1書込み(エラー)
    ''' </summary>
    ''' <param name="Value">書込む文字列</param>
    ''' <remarks>別スレッドから呼び出すにはdelegate,invokeの使用が必要</remarks>
    Private Sub WriteListBox1ErrorString(ByVal Value As String)

        '#1行のバイト数

        ' ItemWidth格納用  2014.02.26

        '幅表示用
        Dim g As Graphics = Graphics.FromHwnd(DataGridView1.Handle)
        Dim f As New StringFormat

        ' String version of the error writer, used by the Button5 exception path. It follows the
        ' same last-character rules as WriteListBox1String and also writes the line in red into
        ' the status column.
        sTmpES.Append(Value)

        Select Case sTmpES(sTmpES.Length - 1)
            Case Chr(10)
                If sTmpES(sTmpES.Length - 2) = Chr(13) Then   '改行

                    sTmpES.Remove(sTmpES.Length - 2, 2)

                    If sTmpES.Length < ListBox1.Items.Item(List1Index).Length Then
                        sTmpES.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmpES.Length))
                    End If
                    ListBox1.Items.Item(List1Index) = sTmpES.ToString
                    ListColor(List1Index) = 1
                    ListBox1.Items.Add("")      '追加
                    ListColor.Add(0)
                    List1Index = List1Index + 1         '次の位置

                    ForeColorDataGridView2(1, dgvRowIndex, Color.Red)
                    DataGridView2(1, dgvRowIndex).Value = sTmpES.ToString
                    ItemWidth = CInt(g.MeasureString(sTmpES.ToString, DataGridView2.Font, Integer.MaxValue, f).Width)
                    If (DataGridView2.Columns(1).Width < ItemWidth) Then
                        DataGridView2.Columns(1).Width = ItemWidth
                    End If

                    sTmpES.Remove(0, sTmpES.Length)       'Listsにコピーしたらクリア
                End If
            Case Chr(13)
                sTmpES.Remove(sTmpES.Length - 1, 1)

                If sTmpES.Length < ListBox1.Items.Item(List1Index).Length Then
                    sTmpES.Append(ListBox1.Items.Item(List1Index).ToString().Substring(sTmpES.Length))
                End If
                ListBox1.Items.Item(List1Index) = sTmpES.ToString
                ListColor(List1Index) = 1

                ForeColorDataGridView2(1, dgvRowIndex, Color.Red)
                DataGridView2(1, dgvRowIndex).Value = sTmpES.ToString
                ItemWidth = CInt(g.MeasureString(sTmpES.ToString, DataGridView2.Font, Integer.MaxValue, f).Width)
                If (DataGridView2.Columns(1).Width < ItemWidth) Then
                    DataGridView2.Columns(1).Width = ItemWidth
                End If

                sTmpES.Remove(0, sTmpES.Length)
        End Select
        g.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' 設定ファイル読み込み時にこのアプリケーションの型だけを許可する
    ''' </summary>
    Private NotInheritable Class SettingsBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Resolves a type only when the assembly's simple name equals that of the assembly
        ''' defining Settings and the type name exists there. Every other request throws
        ''' SerializationException, which Form1_Load catches, so the default empty settings are
        ''' used.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim asm As System.Reflection.Assembly = GetType(Settings).Assembly
            If New System.Reflection.AssemblyName(assemblyName).Name = asm.GetName().Name Then
                Dim t As Type = asm.GetType(typeName)
                If t IsNot Nothing Then
                    Return t
                End If
            End If
            Throw New SerializationException("許可されていない型です: " & typeName)
        End Function
    End Class

#End Region

End Class
