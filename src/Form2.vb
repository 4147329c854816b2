''' <summary>
''' 入出力フォルダ設定
''' </summary>
Public Class Form2

    ''' <summary>
    ''' Fills both boxes from the shared Module1 folders, so the dialog opens on the current
    ''' settings.
    ''' </summary>
    Private Sub Form2_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = srcPath
        TextBox2.Text = dstPath
    End Sub

    ''' <summary>
    ''' 入力フォルダ選択
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' SelectFolder returns an empty string on cancel, which leaves the box as it was.
        Dim folder As String = SelectFolder(Me, TextBox1.Text)
        If Not String.IsNullOrEmpty(folder) Then
            TextBox1.Text = folder
        End If
    End Sub

    ''' <summary>
    ''' 出力フォルダ選択
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim folder As String = SelectFolder(Me, TextBox2.Text)
        If Not String.IsNullOrEmpty(folder) Then
            TextBox2.Text = folder
        End If
    End Sub

    ''' <summary>
    ''' OK(設定して閉じる)
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Only this handler writes the boxes back to the shared folders; Button4 and the close box
        ' leave them as they were, and an empty box stores an empty path.
        srcPath = TextBox1.Text
        dstPath = TextBox2.Text
        Me.Close()
    End Sub

    ''' <summary>
    ''' キャンセル(変更せずに閉じる)
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Me.Close()
    End Sub

End Class
