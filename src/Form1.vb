' Runs a map search for each line of KeywordList.txt inside an embedded WebBrowser and appends one
' CSV row per line to result.csv beside the executable. Timers move control along: DoUrl
' navigates, DocumentCompleted restarts the Timer1 reload timeout and enables Timer2, and Timer2
' calls ProcessPage. ProcessPage then submits the search, clicks through to the next result page,
' or records a rank and navigates back to the empty map page for the next line. While Button1 is
' enabled the run counts as paused, and every handler returns early. Rows wait in resultLines
' until WriteResults flushes them.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports OWCommon


Public Class Form1

    '認証キー
    Private Const KEY_VALUE As String = "Enter_Key121z"
    Private Const IS_SIYOU As Boolean = True

    'タイトル表示に使う文字列
    Private PRODUCT_NAME As String = Application.ProductName
    Private ME_TEXT As String = PRODUCT_NAME & " [ {0}/{1} ]"

    Private maxCount As Int64 = 0
    ''' <summary>
    ''' Zero-based index into keywordList for the line being searched; -1 until a run starts.
    ''' </summary>
    Private currentIndex As Long = -1
    Private keywordList As ArrayList
    ''' <summary>
    ''' Buffered CSV rows not yet written to result.csv; WriteResults clears it only after a
    ''' successful write.
    ''' </summary>
    Private resultLines As New ArrayList
    Private readerUrl As String = ""
    Private isStart As Boolean = True

    Private pastUrl As String = ""

    Private targetKeyword As String = ""
    ''' <summary>
    ''' Running count of result names seen for the current keyword, kept across result pages so
    ''' ranks continue from one page to the next.
    ''' </summary>
    Private searchCount As Integer = 0


    <DllImport("User32.dll")> _
    Private Shared Function PrintWindow(hwnd As IntPtr, hDC As IntPtr, nFlags As Integer) As Boolean
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' OnOff(True) disables Button1 before DoProcess runs, which is what lets StartFirstKeyword
        ' and ProcessPage pass their paused checks.
        OnOff(True)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        OnOff(False)
    End Sub

    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps Panel1 a fixed 65 pixels shorter than the form whenever it is resized.
        Panel1.Height = Me.Height - 65
    End Sub


    Private Sub ReadKeywordList()
        ' Rows still pending from a paused run are written before the list starts anew.
        WriteResults()
        resultLines = New ArrayList
        FileUtil.ReadFile(keywordList, "KeywordList.txt")
    End Sub

    ''' <summary>
    ''' Joins the buffered rows with CRLF and trims the final break, so the file never ends with a
    ''' newline. Appends therefore start with a CRLF, and a new file gets the five-column header
    ''' first. On any exception the rows stay in the list and are retried on the next call.
    ''' </summary>
    Private Sub WriteResults(Optional isWriteUserList As Boolean = False)

        Try
            Dim tmpFilePath As String = ""
            Dim writeText As String = ""

            'CSV出力
            If Not resultLines Is Nothing AndAlso resultLines.Count > 0 Then
                For Each line As String In resultLines
                    writeText += line + vbCrLf
                Next
                writeText = writeText.Trim
            Else
                Exit Sub
            End If
            tmpFilePath = Application.StartupPath + "\result.csv"

            If System.IO.File.Exists(tmpFilePath) = False Then
                writeText = "備考,検索ワード,チェックワード,順位,取得時間" + vbCrLf + writeText
                System.IO.File.WriteAllText(tmpFilePath, writeText, MainClass.TEXT_ENCODING)
            Else
                writeText = vbCrLf + writeText
                System.IO.File.AppendAllText(tmpFilePath, writeText, MainClass.TEXT_ENCODING)
            End If
            resultLines.Clear()

        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try

    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            MainClass.Initialize(Me, Form2, My.Resources.ReadMe, My.Settings)

            ' If the key check fails, the rest of the setup is skipped and no run starts
            ' automatically.
            If NinsyouUtil.InitNinsyou(KEY_VALUE, True, 75264) = False Then
                Exit Sub
            End If
            MainUtil.GetCommandLineArgs(My.Application.CommandLineArgs)

            'タイトルに付け加える
            ME_TEXT = Text + " [ {0}/{1} ]"

            OnOff(False)

            'デバッグ用
            Button1.Text = "実行/再開"
            Button2.Text = "一時中止"

            WebBrowser1.ScriptErrorsSuppressed = True


            My.Settings.DebugMode = True


            WindowState = FormWindowState.Maximized
            Me.Height = Me.Height + 50

            'WebBrowserのバージョン指定
            SystemUtil.SetReg(11000)

            ' Loads the list once at startup so an auto-start run and a manual run both begin from
            ' the file.
            ReadKeywordList()

            If MainUtil.IsAutoKidou = True Then
                ' Starts a run straight away when the command line asked for automatic start.
                OnOff(True)
            End If

        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Button1.Focus()
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Flushes any rows still buffered when the form closes, whether the run finished or
            ' was paused.
            WriteResults()

            My.Settings.Save()
        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub

    Private Sub OnOff(flg As Boolean)
        Try
            ' True starts a fresh run from the first line; False pauses by re-enabling Button1 and
            ' stopping both page timers, so pending ticks return early.
            If flg Then
                Timer_AJAXReadSleep.Enabled = False
                Button1.Enabled = False
                Button2.Enabled = True
                DoProcess()
            Else
                Timer_AJAXReadSleep.Enabled = False
                Button1.Enabled = True
                Button2.Enabled = False
                Timer1.Enabled = False
                Timer2.Enabled = False
            End If
        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub


    Private Sub DoProcess()
        ' Timer1 is the reload timeout, Timer2 the delay between a finished document and
        ' ProcessPage; both come from settings at each start.
        Timer1.Interval = My.Settings.DocumentReadTimeoutTimer
        Timer2.Interval = My.Settings.DocumentReadTimer
        Timer_AJAXReadSleep.Interval = My.Settings.AJAXReadSleepTimer
        Timer_AJAXReadSleep.Enabled = False


        ReadKeywordList()

        currentIndex = -1
        isStart = True

        StartFirstKeyword()
    End Sub

    Private Sub StartFirstKeyword()
        Try
            ' Returns without navigating if the run was paused before this point.
            If Button1.Enabled = True Then Exit Sub

            GC.Collect()
            GC.WaitForPendingFinalizers()
            Application.DoEvents()

            ' Every line starts from this map page with an empty search box; ProcessPage treats
            ' the empty box as the signal to submit a new search.
            readerUrl = "https://www.google.co.jp/maps?t=m&q=&output=classic&dg=ntvo"
            currentIndex = 0
            DoUrl(readerUrl)

        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Each call handles one loaded page. An empty search box means a new line: the keyword is
    ''' typed and submitted. A filled box means results: result names are counted until one equals
    ''' the check word. If none matches and a next-page link exists, it is clicked; otherwise a row
    ''' is buffered with the rank, or "-" when never found, and control moves to the next line.
    ''' </summary>
    Private Sub ProcessPage()
        Dim document As mshtml.HTMLDocument = Nothing
        Dim tmpELM As mshtml.IHTMLElementCollection = Nothing
        Dim find_MESSAGE As String = "このページは表示できません"

        Try
            If Button1.Enabled = True Then Exit Sub

            document = CType(WebBrowser1.Document.DomDocument, mshtml.HTMLDocument)

            Application.DoEvents()

            Dim tmpUrl As String = document.url

            ' A page with no body content is reloaded instead of parsed.
            If document.body Is Nothing OrElse String.IsNullOrEmpty(document.body.innerHTML) Then
                DoUrl(tmpUrl)
                Exit Sub
            End If

            Dim bodyText As String = ""
            If Not document.body Is Nothing Then
                bodyText = document.body.innerText
            End If

            ' Writes the row buffered for the previous line, so each row reaches the file on the
            ' following page load.
            WriteResults()

            Application.DoEvents()

            DebugUtil.LogWriter(tmpUrl, "2")
            ' A failed check stops here; the Finally block still arms Timer1, which reloads the
            ' page later.
            If NinsyouUtil.Ninsyou5(currentIndex) = False Then
                Exit Sub
            End If

            Dim foundTime As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")

            If tmpUrl.Contains("www.google.co.jp/maps") Then
                Dim line As String = CType(keywordList.Item(currentIndex), String)
                Dim values As String() = line.Split(","c)
                ' A line needs at least two commas; shorter lines get no row and are skipped.
                If values.Length < 3 Then
                    GoTo NextKeyword
                End If

                targetKeyword = values(1).Trim

                Dim memo As String = values(0).Trim
                If String.IsNullOrEmpty(targetKeyword) Then
                    GoTo NextKeyword
                End If

                ' The check word is everything after the second comma, so it may hold commas. For
                ' "memo,cafe tokyo,Blue Cafe, Ginza" the memo is "memo", the keyword "cafe tokyo"
                ' and the check word "Blue Cafe, Ginza".
                Dim tmpIndex As Integer = line.IndexOf(",")
                tmpIndex = line.IndexOf(",", tmpIndex + 1)
                Dim checkWord As String = line.Substring(tmpIndex + 1)

                Me.Text = PRODUCT_NAME & " GoogleMap検索(" & targetKeyword & "/" & checkWord & ") [" & (currentIndex + 1) & "/" & keywordList.Count & "]"

                Dim inputSearch As mshtml.HTMLInputTextElement = CType(document.getElementById("q"), mshtml.HTMLInputTextElement)

                ' The count resets only when a new search is submitted, so paging through results
                ' keeps counting.
                If inputSearch.value = "" Then
                    searchCount = 0
                    inputSearch.value = targetKeyword
                    inputSearch.form.submit()
                    Exit Sub
                Else

                    Dim rank As String = "-"
                    tmpELM = document.getElementsByTagName("div")

                    For Each divCTRL As mshtml.HTMLDivElement In tmpELM
                        Dim className As String = divCTRL.className
                        Dim nameText As String = divCTRL.innerText

                        ' Only divs whose class is exactly "name lname" count. With 10 such names
                        ' on page one and a match as the third on page two, the rank is 13.
                        If Not nameText Is Nothing AndAlso Not className Is Nothing AndAlso className = "name lname" Then
                            searchCount += 1

                            ' The page text is trimmed before comparing, but the check word is
                            ' not, so surrounding spaces in the file prevent a match.
                            If nameText.Trim.Equals(checkWord) Then
                                rank = searchCount
                                Exit For
                            End If
                        End If
                    Next

                    If rank = "-" Then
                        tmpELM = document.getElementsByTagName("a")
                        For Each aELM As mshtml.HTMLAnchorElement In tmpELM
                            If Not aELM.innerText Is Nothing AndAlso aELM.innerText = "次へ" Then
                                aELM.click()
                                Exit Sub
                            End If
                        Next
                    End If

                    ' Commas in the check word become full-width commas so each CSV row keeps
                    ' exactly five columns. Lines written here are stored in resultLines
                    ' until the next WriteResults call.
                    resultLines.Add(memo & "," & targetKeyword & "," & checkWord.Replace(",", "，") & "," & rank & "," & foundTime)

                End If
            Else
                Exit Sub
            End If
        Catch ue As UnauthorizedAccessException
            ' Reloading raises DocumentCompleted again, which restarts the timers and retries this
            ' page.
            WebBrowser1.Refresh()
            Exit Sub
        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
            Exit Sub

        Finally
            ' This runs on every way out of the Try, including Exit Sub and GoTo NextKeyword. It keeps
            ' the Timer1 timeout armed, so the current URL is reloaded if no new document
            ' completes.
            Timer1.Enabled = True
        End Try
NextKeyword:

        ' Reached after a row is buffered or a line is skipped.
        currentIndex += 1

        ' After the last line, stop both timers, write the remaining rows, then close the
        ' form. Closing calls WriteResults again, but the list is already empty by then.
        If currentIndex >= keywordList.Count Then
            Try
                Timer1.Enabled = False
                Timer2.Enabled = False
                Application.DoEvents()

                pastUrl = ""

                WriteResults()

                Application.DoEvents()

                ToolListUtil.WriteToolListFilePath(False)


                Application.DoEvents()

            Catch ex As Exception
                DebugUtil.CatchException(ex, False)

            Finally
                If My.Settings.ShowProcessEndMessage Then
                    MessageBox.Show("処理が終了しました。")
                End If
                currentIndex = 0
                ' Closing raises FormClosing, which saves the settings.
                Me.Close()
            End Try
        Else
            ' Returns to the empty map page so the next line starts with a new search.
            DoUrl(readerUrl)
        End If
    End Sub

    ''' <summary>
    ''' Draws the control's window into a new bitmap through PrintWindow. The device context must be
    ''' released before the Graphics object is disposed, and the caller owns the returned bitmap.
    ''' </summary>
    Public Function CaptureControl(ctrl As Control) As Bitmap
        Dim bmp = New Bitmap(ctrl.Width, ctrl.Height)
        Dim g = Graphics.FromImage(bmp)

        'form自身の描画を取得
        Dim dc As IntPtr = g.GetHdc()

        'dcにformの描画させる
        PrintWindow(ctrl.Handle, dc, 0)

        'キャプチャした画像をbitmapに取り出す
        g.ReleaseHdc(dc)

        g.Dispose()
        Return bmp
    End Function


    Private Sub DoUrl(strUrl As String)
        ' A malformed URL throws here before navigation and reaches the caller's exception
        ' handler.
        Dim url As Uri = New Uri(strUrl)

        If Not WebBrowser1 Is Nothing AndAlso Not WebBrowser1.IsDisposed Then
            WebBrowser1.Navigate(url)
        End If
    End Sub


    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        WebUtil.SetUserAgent(My.Settings.IsChangeUA)

        Try
            Try
                TextBox1.Text = WebBrowser1.Url.ToString
            Catch ex As Exception
            End Try
            Application.DoEvents()

            ' Stop then Start restarts the timeout from zero, so Timer1 fires only if no further
            ' document completes within its interval.
            Timer1.Stop()
            Timer1.Start()
            ' Timer2 gives scripts on the page time to run before ProcessPage reads the DOM.
            Timer2.Enabled = True

        Catch ex As Exception
            DebugUtil.CatchException(ex, False)

        Finally
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            Form2.ShowDialog()
        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Try
            Using helpForm As New FormHelp
                helpForm.ShowDialog()
            End Using
        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            If Button1.Enabled = True Then Exit Sub

            ' Fires when no document completed in time; it stops the current load and navigates to
            ' the same URL again.
            WebBrowser1.Stop()

            Dim tmpUrl As String = WebBrowser1.Url.ToString

            DoUrl(tmpUrl)

        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Try
            If Button1.Enabled = True Then Exit Sub

            ' Disabled before ProcessPage so one completed document yields a single page pass.
            Timer2.Enabled = False

            ProcessPage()
        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub

    Private Sub Timer_AJAXReadSleep_Tick(sender As Object, e As EventArgs) Handles Timer_AJAXReadSleep.Tick
        Try
            If Button1.Enabled = True Then Exit Sub

            ' One-shot like Timer2: it disables itself, then processes the current page once.
            Timer_AJAXReadSleep.Enabled = False

            ProcessPage()

        Catch ex As Exception
            DebugUtil.CatchException(ex, False)
        End Try
    End Sub


End Class
