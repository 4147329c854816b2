Imports System.Runtime.InteropServices

''' <summary>
''' Form1とForm2で共有する入出力フォルダ、フォルダ・ファイル選択、プロセス操作
''' </summary>
Module Module1

    ''' <summary>
    ''' 入力フォルダ
    ''' </summary>
    Public srcPath As String

    ''' <summary>
    ''' 出力フォルダ(空の場合は入力ファイルと同じフォルダ)
    ''' </summary>
    Public dstPath As String

#Region "kernel32"

    ''' <summary>
    ''' プロセスエントリ(Windowsの PROCESSENTRY32 と同じ並び)
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure PROCESSENTRY32
        ''' <summary>
        ''' The Tool Help API expects dwSize to hold the marshalled size of this structure before
        ''' Process32First is called.
        ''' </summary>
        Public dwSize As Integer
        Public cntUsage As Integer
        Public th32ProcessID As Integer
        ''' <summary>
        ''' Pointer-sized like the Win32 ULONG_PTR field, so the offsets of the later fields differ
        ''' between 32-bit and 64-bit processes.
        ''' </summary>
        Public th32DefaultHeapID As IntPtr
        Public th32ModuleID As Integer
        Public cntThreads As Integer
        Public th32ParentProcessID As Integer
        Public pcPriClassBase As Integer
        Public dwFlags As Integer
        ''' <summary>
        ''' With CharSet.Ansi this is an inline 260-byte buffer, read back as a string up to its
        ''' first null.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szExeFile As String
    End Structure

    ''' <summary>
    ''' A snapshot handle from CreateToolhelp32Snapshot must be released with CloseHandle.
    ''' </summary>
    Declare Function CreateToolhelp32Snapshot Lib "kernel32" (ByVal dwFlags As Integer, ByVal th32ProcessID As Integer) As IntPtr
    Declare Function Process32First Lib "kernel32" (ByVal hSnapshot As IntPtr, ByRef lppe As PROCESSENTRY32) As Integer
    Declare Function Process32Next Lib "kernel32" (ByVal hSnapshot As IntPtr, ByRef lppe As PROCESSENTRY32) As Integer
    Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Integer

#End Region

    ''' <summary>
    ''' フォルダ選択
    ''' </summary>
    ''' <param name="owner">親ウィンドウ</param>
    ''' <param name="path">最初に開くフォルダ</param>
    ''' <returns>選択したフォルダ、キャンセル時は空</returns>
    Public Function SelectFolder(ByVal owner As IWin32Window, ByVal path As String) As String
        ' Using disposes the dialog on every path, including the Return inside it.
        Using fbd As New FolderBrowserDialog()
            fbd.Description = "フォルダを選択してください"
            fbd.SelectedPath = path
            If (fbd.ShowDialog(owner) = DialogResult.OK) Then
                Return fbd.SelectedPath
            End If
        End Using
        ' Reached on cancel; callers such as Form2 test the result with String.IsNullOrEmpty.
        Return ""
    End Function

    ''' <summary>
    ''' ファイル選択(複数可)
    ''' </summary>
    ''' <param name="path">最初に開くフォルダ</param>
    ''' <returns>選択したファイル、キャンセル時はNothing</returns>
    Public Function SelectFiles(ByVal path As String) As String()
        Using ofd As New OpenFileDialog()
            ofd.Filter = "TSファイル(*.ts)|*.ts"
            ofd.InitialDirectory = path
            ' Multiselect makes FileNames return every chosen file as a full path.
            ofd.Multiselect = True
            If (ofd.ShowDialog() = DialogResult.OK) Then
                Return ofd.FileNames
            End If
        End Using
        ' Cancel gives Nothing, not an empty array, so callers must check for Nothing before
        ' looping.
        Return Nothing
    End Function

    ''' <summary>
    ''' 指定IDのプロセスを終了する(該当するプロセスがなければ何もしない)
    ''' </summary>
    ''' <param name="ProcId">プロセスID</param>
    Public Sub ProcessTerminate(ByVal ProcId As Integer)
        ' Scanning all processes lets an unknown ID match nothing, whereas Process.GetProcessById
        ' would throw for it.
        For Each p As Process In Process.GetProcesses()
            If (p.Id = ProcId) Then
                p.Kill()
            End If
        Next
    End Sub

End Module
