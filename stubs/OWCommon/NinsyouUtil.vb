' Replacement for the licence check of the maker's OWCommon library. Its licence server can't be had,
' so no licence is ever granted here: the program runs only as the trial, or not at all.
Public Class NinsyouUtil

    ' The trial handles this many keyword lines.
    Private Const TRIAL_LINES As Integer = 5

    Public Shared Function InitNinsyou(key As String, trial As Boolean, productNo As Integer) As Boolean
        If trial Then
            MainClass.MainForm.Text &= " (試用版)"
            Return True
        End If
        MessageBox.Show("ライセンスが見つかりません。", MainClass.MainForm.Text)
        Return False
    End Function

    Public Shared Function Ninsyou5(index As Long) As Boolean
        If index < TRIAL_LINES Then Return True
        MessageBox.Show("試用版で処理できるのは " & TRIAL_LINES & " 件までです。処理を終了します。", MainClass.MainForm.Text)
        MainClass.MainForm.Close()
        Return False
    End Function
End Class
