Imports System.Text
Imports _5chLogChanger

Public Class ConvertTests
    ''' <summary>
    ''' DlThreadPage numbers the posts from 1, gives post i the time 10:0(i-1):00.00 and ID:id(i-1),
    ''' and puts each body between spaces; the first body here holds a &lt;br&gt; so the expected
    ''' log can show it split over two lines.
    ''' </summary>
    <Fact>
    Public Sub RegularExp_DlThreadUtf8_GivesTitlePostsAndSummary()
        Dim page As String = WritePage(NewDir(), "a.html", DlThreadPage("テストスレ", "本文その一<br>二行目", "本文その二"))
        ' regularExp takes the path of the saved page and returns the whole log as one string of
        ' CRLF-separated lines: the title, then Module1.wkLine, then each post's header followed
        ' by its body lines, and a summary last.
        Dim log As String = Module1.regularExp(page)
        Dim lines As String() = log.Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal("テストスレ", lines(0))
        Assert.Equal(Module1.wkLine, lines(1))
        ' Worked example: "<dt>1 ：名無しさん：2024/01/02(火) 10:00:00.00 ID:id0</dt>" must become the
        ' number, 名前：@name@投稿日：date, then the ID without its "ID:" prefix, joined by single
        ' spaces.
        Assert.Equal("1 名前：@名無しさん@投稿日：2024/01/02(火) 10:00:00.00 id0", lines(2))
        Assert.Equal("本文その一", lines(3))
        Assert.Equal("二行目", lines(4))
        ' The summary must report highest post number 2 and 2 posts taken; the text inside the
        ' parentheses changes from run to run, so only its start and the trailing DL tag are
        ' checked.
        Assert.StartsWith("最大レス番: 2、取得件数: 2 取得年月日(", lines.Last())
        Assert.EndsWith(" DL", lines.Last())
    End Sub
End Class

Public Class ConvertMoreTests
    <Fact>
    Public Sub RegularExp_ShitarabaEucJp_GivesNumberedPosts()
        ' The page is saved as EUC-JP bytes to match its meta charset, so the Japanese title,
        ' names and bodies only come out right if the page is decoded with that charset.
        Dim euc As Encoding = Encoding.GetEncoding("EUC-JP")
        ' Only posts 1 and 3 exist, so post 2 is missing; each ID ends its header before a line
        ' feed inside dt, and each body is padded with spaces.
        Dim html As String = "<html><head><meta charset=""EUC-JP""><title>雑談 - したらば掲示板</title></head><body><dl>" &
            "<dt><a name=""1"">1</a> 名前：<b>名無し</b> 投稿日：2024/01/02(火) 10:00:00 ID:aa" & vbLf & "</dt><dd> 一番目 </dd>" & vbLf &
            "<dt><a name=""3"">3</a> 名前：<b>名無し</b> 投稿日：2024/01/02(火) 10:02:00 ID:bb" & vbLf & "</dt><dd> 三番目 </dd>" & vbLf &
            "</dl></body></html>"
        Dim log As String = Module1.regularExp(WritePage(NewDir(), "s.html", html, euc))
        Dim lines As String() = log.Split({vbCrLf}, StringSplitOptions.None)
        ' The " - したらば掲示板" suffix must be cut from the title line.
        Assert.Equal("雑談", lines(0))
        ' This layout's header is expected without the ID, and the spaces around 一番目 are trimmed;
        ' post 3's header sits at index 5, so one line separates post 1's body from it.
        Assert.Equal("1 名前：@名無し@投稿日：2024/01/02(火) 10:00:00", lines(2))
        Assert.Equal("一番目", lines(3))
        Assert.Equal("3 名前：@名無し@投稿日：2024/01/02(火) 10:02:00", lines(5))
        ' the gap at 2 is reported
        Assert.Contains("最大レス番: 3、取得件数: 2、欠番推定: 2", log)
        ' The log ends with a Shitaraba tag, where the summary of the dl.thread page ended with
        ' DL.
        Assert.EndsWith(" Shitaraba", log)
    End Sub

    <Fact>
    Public Sub RegularExp_OldAnchorHeadersAndIdAfterMarkup_GivePostsNamesAndIds()
        ' Older dt markup: the number sits in an anchor, a space follows 投稿日：, the header ends in
        ' <br>, and the body lines are split by LF inside dd; the expected header drops that space
        ' and the body keeps both lines.
        Dim old As String = "<html><head><meta charset=""UTF-8""><title>旧スレ</title></head><body><dl>" &
            "<dt><a name=""1"">1</a> 名前：<b>名無し</b> 投稿日： 2024/01/02(火) 10:00:00<br></dt><dd>旧本文" & vbLf & "二行目" & vbLf & "</dd>" & vbLf & "</dl></body></html>"
        Dim lines As String() = Module1.regularExp(WritePage(NewDir(), "o.html", old)).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal({"1 名前：@名無し@投稿日：2024/01/02(火) 10:00:00", "旧本文", "二行目"}, lines.Skip(2).Take(3))

        ' List layout: each post is an li with info and body divs, and post 1's ID sits in a uid
        ' span after its body.
        Dim newLayout As String = "<html><head><meta charset=""UTF-8""><title>新スレ</title></head><body><ul>" &
            "<li id=""res_1"" class=""threadview_response""><div class=""threadview_response_info"">1 名無し 2024/01/02(火) 10:00:00</div><div class=""threadview_response_body"">本文一</div><span class=""uid"">ID:abc</span></li>" &
            "<li id=""res_2"" class=""threadview_response""><div class=""threadview_response_info"">2 名無し 2024/01/02(火) 10:01:00</div><div class=""threadview_response_body"">本文二</div></li></ul></body></html>"
        Dim log As String = Module1.regularExp(WritePage(NewDir(), "n.html", newLayout))
        ' That trailing ID must still appear at the end of post 1's header, as "abc"; post 2 has
        ' no uid span, so its header ends at the time.
        Assert.Contains("1 名前：@名無し@投稿日：2024/01/02(火) 10:00:00 abc" & vbCrLf, log)
        Assert.Contains("2 名前：@名無し@投稿日：2024/01/02(火) 10:01:00" & vbCrLf, log)
    End Sub

    <Fact>
    Public Sub HtmlRead_WritesSameBaseNameTxtInShiftJis()
        Dim dir As String = NewDir()
        Dim page As String = WritePage(dir, "0001.html", DlThreadPage("スレ", "本文"))
        Dim f = OpenMain()
        Try
            ' htmlRead is private, so Run invokes it by reflection with an array of page paths,
            ' the folder and 0; it returns a Task, which must be waited on before the output is
            ' checked.
            CType(Run(f, "htmlRead", New String() {page}, dir, 0), Threading.Tasks.Task).Wait()
            Dim txt As String = Path.Combine(dir, "0001.txt")
            Assert.True(File.Exists(txt))
            ' The log must land beside the page under the same base name and read back correctly
            ' as Shift_JIS.
            Assert.StartsWith("スレ" & vbCrLf, File.ReadAllText(txt, Sjis()))
        Finally
            ' Closing in Finally means a failed assertion still leaves no shown form behind for
            ' the next OpenMain.
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ReadJson_RejectsUnknownMissingAndStringCount_ListingEach()
        Dim p As String = Path.Combine(NewDir(), "bbsInfo.json")
        ' Three faults in one entry: numberOfPosts is a string, status is missing, and extra is an
        ' unknown key; the message must name the JSON path of each, so every violation is
        ' reported, not only the first.
        File.WriteAllText(p, "[{""webUrl"":""u"",""bbsName"":null,""fileName"":""f"",""numberOfPosts"":""12"",""numberOfPostsAdd"":0,""extra"":1}]")
        Dim ex = Assert.ThrowsAny(Of Newtonsoft.Json.JsonException)(Sub() clsJson.bbsInfo.ReadJson(p))
        Assert.Contains("#/[0].numberOfPosts", ex.Message)
        Assert.Contains("#/[0].status", ex.Message)
        Assert.Contains("#/[0].extra", ex.Message)

        ' A null bbsName, a null status and an empty fileName are accepted, and a numeric count
        ' reads back as 3.
        File.WriteAllText(p, "[{""webUrl"":""u"",""bbsName"":null,""fileName"":"""",""numberOfPosts"":3,""numberOfPostsAdd"":1,""status"":null}]")
        Assert.Equal(3, clsJson.bbsInfo.ReadJson(p).Single().numberOfPosts)
    End Sub

    <Fact>
    Public Sub DownloadHtmlAsync_WritesBytesUnchangedSendsAgentAndThrowsOn404()
        Dim body As Byte() = Sjis().GetBytes("<html>シフトJIS</html>")
        Dim baseUrl As String = Nothing
        Dim agent(0) As String
        Using Serve(New Dictionary(Of String, Byte()) From {{"/t/1", body}}, baseUrl, agent)
            Dim dest As String = Path.Combine(NewDir(), "p.html")
            Dim http As New cHttpCom()
            ' The server sends Shift_JIS bytes, so an identical file shows the body was written
            ' without being decoded, and agent(0) shows the given User-Agent was sent.
            http.DownloadHtmlAsync(baseUrl & "/t/1", dest, "TestAgent/1.0").Wait()
            Assert.Equal(body, File.ReadAllBytes(dest))
            Assert.Equal("TestAgent/1.0", agent(0))
            ' A 404 surfaces through Wait as an AggregateException wrapping HttpRequestException,
            ' and no file may be created at the destination.
            Dim ex = Assert.Throws(Of AggregateException)(Sub() http.DownloadHtmlAsync(baseUrl & "/missing", dest & "2", "").Wait())
            Assert.IsType(Of Net.Http.HttpRequestException)(ex.InnerException)
            Assert.False(File.Exists(dest & "2"))
        End Using
    End Sub
End Class
