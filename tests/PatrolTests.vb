Imports System.Text
Imports Microsoft.Win32
Imports _5chLogChanger

Public Class PatrolTests
    Private Shared Sub SetTrialStart(day As Date)
        ' The trial start is kept under HKCU Software\5LogCng as CreateDate in yyyy/MM/dd; the
        ' invariant culture keeps the separators as slashes whatever the machine's culture.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\5LogCng")
            key.SetValue("CreateDate", day.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture))
        End Using
    End Sub

    Private Shared Sub WaitForPatrol(f As frmMain)
        ' The patrol finishes while the UI thread keeps pumping messages; this pumps until the
        ' private _patrolWorking flag clears, stopping after 60 seconds so that a stuck patrol
        ' fails the assertions instead of hanging the run.
        Dim until As Date = Date.Now.AddSeconds(60)
        Application.DoEvents()
        While CBool(Field(f, "_patrolWorking")) AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub RegistKey_RefusesEmptyAndWrongKey()
        Dim f = OpenMain()
        Try
            Dim expected As String() = Nothing
            Using answer As New DialogAnswerer(onModal:=
                Sub(dlg)
                    Dim form2 = CType(dlg, Form2)
                    expected = {form2.fm2Msg1, form2.fm2Msg2}
                    form2.txtRegistKey.Text = ""
                    form2.btnRegist.PerformClick()
                    form2.txtRegistKey.Text = "123"
                    form2.btnRegist.PerformClick()
                    form2.btnBack.PerformClick()
                End Sub)
                f.registKey.PerformClick()
                ' Texts first holds the dialog's title, then the two message texts, which must
                ' equal Form2's fm2Msg1 and fm2Msg2 in that order.
                Assert.Equal({"License", "登録キーを入力して下さい。", "登録キーが違います。"}, answer.Texts)
                Assert.Equal(expected, answer.Texts.Skip(1))
            End Using
            ' Neither refused key may be written to the ini as RegKey.
            Assert.Equal("", New ClsIni(IniPath).GetProfileString("Settings", "RegKey", ""))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PastTheTrial_PatrolRefusesAndFetchesNothing()
        Dim baseUrl As String = Nothing
        Dim agent(0) As String
        ' A start 30 days back must leave the form locked (LockFlg 1) with the patrol button not
        ' Chartreuse.
        SetTrialStart(Date.Today.AddDays(-30))
        Dim f = OpenMain()
        Try
            Using Serve(New Dictionary(Of String, Byte()), baseUrl, agent)
                ' One thread on the local server, so any fetch would leave a User-Agent in
                ' agent(0).
                File.WriteAllText(JsonPath, $"[{{""webUrl"":""{baseUrl}/test/read.cgi/a/1/"",""bbsName"":"""",""fileName"":"""",""numberOfPosts"":0,""numberOfPostsAdd"":0,""status"":""""}}]")
                Assert.Equal(1, f.LockFlg)
                Assert.NotEqual(Drawing.Color.Chartreuse, f.btnPatrol.BackColor)
                f.tbctl.SelectedTab = f.tbpg3
                Using answer As New DialogAnswerer()
                    f.btnPatrol.PerformClick()
                    WaitForPatrol(f)
                    ' The only dialog is the ExpirationOfaTerm text, and agent(0) staying Nothing
                    ' proves no request was sent.
                    Assert.Equal({CStr(Field(f, "ExpirationOfaTerm"))}, answer.Texts)
                End Using
                Assert.Null(agent(0))
            End Using
        Finally
            f.Close()
            ' Resetting the start to today keeps later tests unlocked.
            SetTrialStart(Date.Today)
        End Try
    End Sub

    <Fact>
    Public Sub Patrol_FetchesConvertsAndFilesEachThread_CountsIntoJson()
        Dim saveDir As String = NewDir()
        Dim baseUrl As String = Nothing
        Dim pages As New Dictionary(Of String, Byte()) From {
            {"/test/read.cgi/a/1/", Encoding.UTF8.GetBytes(DlThreadPage("巡回スレ一", "一", "二"))},
            {"/test/read.cgi/a/2/", Encoding.UTF8.GetBytes(DlThreadPage("巡回スレ二", "一", "二", "三"))}}
        SetTrialStart(Date.Today)
        ' SavePath and UserAgent come from the ini; a/1 serves 2 posts, a/2 serves 3, and a/3 is
        ' not served, so it answers 404.
        Dim f = OpenMain("[Settings]" & vbLf & "SavePath=" & saveDir & vbLf & "UserAgent=Patrol/1" & vbLf)
        Try
            Using server = Serve(pages, baseUrl), answer As New DialogAnswerer()
                f.tbctl.SelectedTab = f.tbpg3
                ' Of four lines, "no url here" adds no entry, leaving 3; a/2/l50 must still reach
                ' the served a/2/ page, since its count comes back as 3.
                f.txtWebUrls.Text = String.Join(Environment.NewLine, {baseUrl & "/test/read.cgi/a/1/", "no url here", baseUrl & "/test/read.cgi/a/2/l50", baseUrl & "/test/read.cgi/a/3/"})
                f.btnJsonAllin.PerformClick()
                Assert.Equal(3, clsJson.bbsInfo.ReadJson(JsonPath).Count)

                f.btnPatrol.PerformClick()
                WaitForPatrol(f)
                Dim list = clsJson.bbsInfo.ReadJson(JsonPath)
                ' Counts follow the JSON order: 2 and 3 for the served pages, and 0 with a
                ' DL_Error status for the 404; bbsName takes the page title.
                Assert.Equal({2, 3, 0}, list.Select(Function(b) b.numberOfPosts))
                Assert.StartsWith("Success", list(0).status)
                Assert.StartsWith("DL_Error", list(2).status)
                Assert.Equal("巡回スレ一", list(0).bbsName)
                ' Logs are named after the title, written in Shift_JIS to SavePath, and only two
                ' exist because the failed thread writes none; the fetched html goes to an html
                ' folder beside the exe.
                Assert.StartsWith("巡回スレ二" & vbCrLf, File.ReadAllText(Path.Combine(saveDir, "巡回スレ二.txt"), Sjis()))
                Assert.Equal(2, Directory.GetFiles(saveDir).Length)
                Assert.True(File.Exists(Path.Combine(ExeDir, "html", "巡回スレ一.html")))
                Assert.Equal("3", f.dgvwWeb.Rows(1).Cells("numberOfPosts").Value.ToString())

                ' a second patrol after the first thread gained a post shows the increase
                pages("/test/read.cgi/a/1/") = Encoding.UTF8.GetBytes(DlThreadPage("巡回スレ一", "一", "二", "三"))
                ' a/1 now has 3 posts, so the second patrol stores 3 with numberOfPostsAdd 1 (3
                ' minus the earlier 2), while a/2 is unchanged and gets 0.
                f.btnPatrol.PerformClick()
                WaitForPatrol(f)
                list = clsJson.bbsInfo.ReadJson(JsonPath)
                Assert.Equal({3, 1}, {list(0).numberOfPosts, list(0).numberOfPostsAdd})
                Assert.Equal(0, list(1).numberOfPostsAdd)
            End Using
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RegisterOrUpdate_NormalisesAnItestUrl()
        Dim f = OpenMain()
        Try
            f.tbctl.SelectedTab = f.tbpg3
            ' The itest URL must become egg.5ch.net, with the egg segment moved into the host and
            ' ?x=1 replaced by ?v=pc, and ".txt" must be dropped from the file name.
            f.txtWebUrl.Text = "https://itest.5ch.net/egg/test/read.cgi/board/1234567890/?x=1"
            f.txtFileName.Text = "mylog.txt"
            f.btnJsonUpd.PerformClick()
            Dim saved = clsJson.bbsInfo.ReadJson(JsonPath).Single()
            Assert.Equal("https://egg.5ch.net/test/read.cgi/board/1234567890/?v=pc", saved.webUrl)
            Assert.Equal("mylog", saved.fileName)
            Assert.Equal(saved.webUrl, f.dgvwWeb.Rows(0).Cells("webUrl").Value)

            ' updating the selected row keeps its stored URL and adds no row
            f.txtFileName.Text = "renamed"
            ' The row registered above is now selected, so this click must rename it and add no
            ' second entry.
            f.btnJsonUpd.PerformClick()
            Assert.Equal({"renamed"}, clsJson.bbsInfo.ReadJson(JsonPath).Select(Function(b) b.fileName))
        Finally
            f.Close()
        End Try
    End Sub
End Class
