Public Class Form2

    '設定画面: My.Settings をそのまま表示して変更させる。保存は Form1 の終了時に行う。
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PropertyGrid1.SelectedObject = My.Settings
    End Sub

End Class
