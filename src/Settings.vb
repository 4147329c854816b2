''' <summary>
''' 設定ファイル(TsTKsettings.config)に保存する入出力フォルダ
''' </summary>
<Serializable()>
Public Class Settings
    ''' <summary>
    ''' These mirror the two Module1 folder paths for writing to the settings file.
    ''' </summary>
    Public srcPath As String
    Public dstPath As String
End Class
