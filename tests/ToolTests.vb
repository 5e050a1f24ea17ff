' The tool's jobs, each run through Form1 against the Google Maps stand-in, in the test program's folder.

Public Class ToolTests

    Private Shared ReadOnly ResultFile As String = Path.Combine(Application.StartupPath, "result.csv")
    Private Const HEADER As String = "備考,検索ワード,チェックワード,順位"
    Private Const FOUND_ON_PAGE_2 As String = "渋谷,ラーメン 渋谷,醤油らーめん 若葉"
    Private Const FOUND_ROW As String = FOUND_ON_PAGE_2 & ",13"

    Shared Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        GoogleMaps.MapsServer.Start(port)
        Environment.SetEnvironmentVariable(BrowserStandIn.WebBrowser.BASE_VARIABLE, "http://127.0.0.1:" & port & "/")
    End Sub

    Private Shared Sub WriteKeywordList(ParamArray lines As String())
        File.WriteAllLines(Path.Combine(Application.StartupPath, "KeywordList.txt"), lines, MainClass.TEXT_ENCODING)
    End Sub

    ' Opens Form1 on the keyword list, with short timers and no end message.
    Private Shared Function OpenTool(ParamArray lines As String()) As Form1
        WriteKeywordList(lines)
        Dim settings = GoogleMapSearchInputCheckTool.My.MySettings.Default
        settings.DocumentReadTimer = 50
        settings.ShowProcessEndMessage = False
        Dim tool As New Form1
        tool.Show()
        Return tool
    End Function

    Private Shared Function WaitFor(done As Func(Of Boolean), Optional seconds As Double = 60) As Boolean
        Dim limit = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return done()
    End Function

    ' Acts on the dialog of type T that the next click opens, from inside its modal loop, then closes it.
    Private Shared Sub WhenDialogOpens(Of T As Form)(act As Action(Of T))
        Dim poll As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler poll.Tick, Sub()
                                  Dim dialog = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Modal)
                                  If dialog Is Nothing Then Exit Sub
                                  poll.Dispose()
                                  act(dialog)
                                  dialog.Close()
                              End Sub
        poll.Start()
    End Sub

    ' result.csv without the time column.
    Private Shared Function ResultRows() As String()
        Return File.ReadAllLines(ResultFile, MainClass.TEXT_ENCODING).Select(Function(l) String.Join(",", l.Split(","c).Take(4))).ToArray
    End Function

    <Fact>
    Public Sub StartOpensTheTrialWithTheKeywordListRead()
        Dim tool = OpenTool(FOUND_ON_PAGE_2, "a,b,c")
        Assert.Contains("試用版", tool.Text)
        Assert.True(tool.Button1.Enabled)
        Assert.False(tool.Button2.Enabled)
        Assert.Equal(2, GetType(Form1).GetField("keywordList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(tool).Count)
        tool.Close()
    End Sub

    <Fact>
    Public Sub SettingsChangedInForm2AreUsedByTheNextRun()
        Dim tool = OpenTool(FOUND_ON_PAGE_2)
        Dim shown As Object = Nothing
        WhenDialogOpens(Of Form2)(Sub(dialog)
                                      shown = dialog.PropertyGrid1.SelectedObject
                                      ComponentModel.TypeDescriptor.GetProperties(shown)("DocumentReadTimer").SetValue(shown, 70)
                                  End Sub)
        tool.Button3.PerformClick()
        Assert.Same(GoogleMapSearchInputCheckTool.My.MySettings.Default, shown)
        tool.Button1.PerformClick()
        Assert.Equal(70, tool.Timer2.Interval)
        tool.Close()
    End Sub

    <Fact>
    Public Sub HelpShowsTheReadMe()
        Dim tool = OpenTool()
        Dim text As String = Nothing
        WhenDialogOpens(Of FormHelp)(Sub(help) text = help.Controls(0).Text)
        tool.Button4.PerformClick()
        Assert.Equal(GoogleMapSearchInputCheckTool.My.Resources.ReadMe, text)
        tool.Close()
    End Sub

    <Fact>
    Public Sub RunWritesARowForEachGoodLineAndASecondRunAppends()
        File.Delete(ResultFile)
        For run = 1 To 2
            Dim tool = OpenTool(FOUND_ON_PAGE_2, "新宿,カフェ 新宿,ない店", "空,,珈琲 月光", "短い,カフェ", "神田,そば 神田,更科そば 白樺, 神田本店")
            tool.Button1.PerformClick()
            Assert.True(WaitFor(Function() tool.IsDisposed))
        Next
        Dim rows = {FOUND_ROW, "新宿,カフェ 新宿,ない店,-", "神田,そば 神田,更科そば 白樺， 神田本店,3"}
        Assert.Equal({HEADER}.Concat(rows).Concat(rows), ResultRows())
    End Sub

    <Fact>
    Public Sub TheTrialEndsTheRunAtTheSixthLine()
        File.Delete(ResultFile)
        Dim tool = OpenTool(Enumerable.Repeat("新宿,カフェ 新宿,珈琲 月光", 6).ToArray)
        WhenDialogOpens(Of Form)(Sub(message) Exit Sub)
        tool.Button1.PerformClick()
        Assert.True(WaitFor(Function() tool.IsDisposed))
        Assert.Equal(1 + 5, ResultRows().Length)
    End Sub

    <Fact>
    Public Sub OffStopsTheRun()
        File.Delete(ResultFile)
        Dim tool = OpenTool(FOUND_ON_PAGE_2)
        Dim loads = 0
        AddHandler tool.WebBrowser1.DocumentCompleted, Sub() loads += 1
        tool.Button1.PerformClick()
        Assert.True(WaitFor(Function() loads > 0))
        tool.Button2.PerformClick()
        Assert.True(tool.Button1.Enabled)
        WaitFor(Function() False, 0.5)
        Dim loadsAtOff = loads
        WaitFor(Function() False, 1)
        Assert.Equal(loadsAtOff, loads)
        Assert.False(File.Exists(ResultFile))
        tool.Close()
    End Sub

    <Fact>
    Public Sub AutoStartSwitchRunsTheListByItself()
        WriteKeywordList(FOUND_ON_PAGE_2)
        Dim toolList = Path.Combine(Application.StartupPath, "ToolList.txt")
        File.Delete(ResultFile)
        File.Delete(toolList)
        Using program = Process.Start(New ProcessStartInfo("mono", "GoogleMapSearchInputCheckTool.exe " & MainUtil.AUTO_START_SWITCH) With {
                                      .UseShellExecute = False, .WorkingDirectory = Application.StartupPath})
            ' The program writes its path in the tool list at the end of the run, after result.csv.
            Dim ended = WaitFor(Function() File.Exists(toolList) AndAlso File.ReadAllText(toolList).Contains("GoogleMapSearchInputCheckTool.exe,"))
            If Not program.HasExited Then program.Kill()
            Assert.True(ended)
        End Using
        Assert.Equal({HEADER, FOUND_ROW}, ResultRows())
    End Sub
End Class
