' Replacement for the file, log, registry and tool-list helpers of the maker's OWCommon library.
' Every file lies beside the program.

Public Class FileUtil
    ' Fills the list with the lines of the file; a missing file gives an empty list.
    Public Shared Sub ReadFile(ByRef list As ArrayList, fileName As String)
        If list Is Nothing Then list = New ArrayList Else list.Clear()
        Dim filePath = Path.Combine(Application.StartupPath, fileName)
        If File.Exists(filePath) Then list.AddRange(File.ReadAllLines(filePath, MainClass.TEXT_ENCODING))
    End Sub

    Friend Shared Sub AppendLine(fileName As String, text As String)
        File.AppendAllText(Path.Combine(Application.StartupPath, fileName),
                           DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & text & vbCrLf, MainClass.TEXT_ENCODING)
    End Sub
End Class

Public Class DebugUtil
    Public Shared Sub CatchException(ex As Exception, showMessage As Boolean)
        FileUtil.AppendLine("Error.log", ex.ToString)
        If showMessage Then MessageBox.Show(ex.ToString)
    End Sub

    ' Written only while the DebugMode setting is on, to Log{name}.log.
    Public Shared Sub LogWriter(text As String, name As String)
        If MainClass.Settings IsNot Nothing AndAlso CBool(MainClass.Settings("DebugMode")) Then
            FileUtil.AppendLine("Log" & name & ".log", text)
        End If
    End Sub
End Class

Public Class SystemUtil
    ' The Internet Explorer version the program's browser control emulates.
    Public Shared Sub SetReg(version As Integer)
        Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION",
                          Path.GetFileName(Application.ExecutablePath), version, RegistryValueKind.DWord)
    End Sub
End Class

Public Class ToolListUtil
    Private Const TOOL_LIST_FILE As String = "ToolList.txt"

    ' Keeps one line a program in the list: its path and the flag.
    Public Shared Sub WriteToolListFilePath(flag As Boolean)
        Dim listPath = Path.Combine(Application.StartupPath, TOOL_LIST_FILE)
        Dim exePath = Application.ExecutablePath
        Dim lines As New List(Of String)
        If File.Exists(listPath) Then lines.AddRange(File.ReadAllLines(listPath).Where(Function(l) Not l.StartsWith(exePath & ",")))
        lines.Add(exePath & "," & flag)
        File.WriteAllLines(listPath, lines)
    End Sub
End Class
