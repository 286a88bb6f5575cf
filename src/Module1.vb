' Turns saved bulletin-board thread pages into a plain-text listing and filters that listing by
' word. regularExp decodes one HTML file and strips scripts and styles. It then picks one page
' layout (Shitaraba, MIMIZUN, DL, NEW, ITEST or OLD) from markers in the markup and extracts each
' post's number, name, date, optional ID and body into a dictionary sorted by post number. Its
' output is the title, the posts separated by wkLine, a summary of the highest number, post count
' and gaps, and a fetch timestamp. regularExpSelect reparses exactly that text, relying on the
' '名前：@…@投稿日：' header and on wkLine as the record terminator, so the two must change together. The
' remaining functions are standalone helpers for file listing, path suffixes, and encoding
' detection or conversion.
Imports System.Text.RegularExpressions
Imports System.Web.HttpUtility

Module Module1
    Public gOutputPath As String
    ''' <summary>
    ''' Separator written after the title and after every post. regularExpSelect uses it, escaped,
    ''' as the end marker of each record, so changing it changes both how the output looks and how
    ''' it is reparsed.
    ''' </summary>
    Public Const wkLine = "---------------------------------------------------------------------------------------------------------------------------------------"
    Public Const debugModeOn As Long = 0
    Public totalNodeCount As Integer = 0

    ''' <summary>
    ''' Returns the text listing for one saved thread page. A path that cannot be opened makes the
    ''' reader below throw, and nothing here catches it.
    ''' </summary>
    Public Function regularExp(ByVal inFileName As String) As String
        Dim outHead As String
        ' Code-page encodings such as shift_jis and EUC-JP can only be resolved by
        ' Encoding.GetEncoding after this provider is registered; without it the next two lines
        ' throw.
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)

        Dim wkShiftJis As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim wkEuc As System.Text.Encoding = System.Text.Encoding.GetEncoding("EUC-JP")
        Dim wkUtf As System.Text.Encoding = System.Text.Encoding.UTF8

        Dim wkOriginalStr As String = ""
        Dim wkHtml As String = ""
        Dim wkCharset As String = ""
        Dim wkTitle As String = ""
        Dim pageMaxNumber As Integer = 0
        Dim boardType As String = ""

        ' まず原文を読み込む (Shift_JIS扱い)
        Using reader = New System.IO.StreamReader(inFileName, wkShiftJis, detectEncodingFromByteOrderMarks:=True)
            ' This first read decodes as Shift_JIS unless a byte-order mark says otherwise. The
            ' text only needs to be good enough to find the ASCII meta charset declaration, and it
            ' becomes the final HTML only when no EUC-JP or UTF-8 charset is declared.
            wkOriginalStr = reader.ReadToEnd()
        End Using

        ' <meta ...> から charset 判定
        Dim metaCharsetRegex As New Regex(
            "(?is)<meta[^>]+charset\s*=\s*[""']?(?<mcharset1>[^""'>\s;]+)|<meta[^>]+content\s*=\s*[""'][^""']*charset\s*=\s*(?<mcharset2>[^""'>\s;]+)",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline,
            TimeSpan.FromSeconds(2)
        )
        ' Only the first meta tag carrying a charset counts. The first alternative also reaches
        ' into content="...; charset=X", because [^>]+ can span up to the word charset, so
        ' mcharset2 only serves when the first group is empty. No match leaves both groups empty.
        Dim metaMatch As Match = metaCharsetRegex.Match(wkOriginalStr)
        wkCharset = metaMatch.Groups("mcharset1").Value
        If String.IsNullOrEmpty(wkCharset) Then
            wkCharset = metaMatch.Groups("mcharset2").Value
        End If
        If wkCharset Is Nothing Then
            wkCharset = ""
        End If
        ' Normalising case lets 'utf-8', 'Utf-8' and 'UTF-8' all reach the same branch below; an
        ' empty value falls through to the Else branch.
        wkCharset = wkCharset.Trim().ToUpperInvariant()

        ' The file is read a second time with the declared encoding, then pushed through Shift_JIS
        ' bytes and back. Any character Shift_JIS cannot represent is replaced by the encoding's
        ' fallback character, so every later step sees only Shift_JIS-representable text.
        If wkCharset = "EUC-JP" OrElse wkCharset = "EUC_JP" Then
            Dim wkEucText As String = IO.File.ReadAllText(inFileName, wkEuc)
            Dim eucBytes As Byte() = wkEuc.GetBytes(wkEucText)
            Dim sjisBytes As Byte() = System.Text.Encoding.Convert(wkEuc, wkShiftJis, eucBytes)
            wkHtml = wkShiftJis.GetString(sjisBytes)
        ElseIf wkCharset = "UTF-8" OrElse wkCharset = "UTF8" Then
            ' Same round trip as the EUC-JP branch, starting from a UTF-8 read.
            Dim wkUtfText As String = IO.File.ReadAllText(inFileName, wkUtf)
            Dim utf8Bytes As Byte() = wkUtf.GetBytes(wkUtfText)
            Dim sjisBytes As Byte() = System.Text.Encoding.Convert(wkUtf, wkShiftJis, utf8Bytes)
            wkHtml = wkShiftJis.GetString(sjisBytes)
        Else
            ' For any other or absent charset, the first Shift_JIS (or BOM-detected) decode is
            ' used as is, without the round trip.
            wkHtml = wkOriginalStr
        End If
        ' Non-breaking spaces become ordinary spaces before any extraction, so names, dates and
        ' bodies carry plain spaces in the output.
        wkHtml = wkHtml.Replace(ChrW(&HA0), " "c)

        ' Whole script and style elements, content included, are removed before any pattern looks
        ' for posts, so markup-like text inside scripts cannot be taken for posts. The
        ' backreference \1 makes each block end at the closing tag of the same name.
        wkHtml = Regex.Replace(
            wkHtml,
            "(?is)<(script|style)\b[\s\S]*?</\1>",
            "",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline
        )

        ' タイトル抽出
        Dim titleRegex As New Regex(
            "(?is)<title>\s*(?<mtitle>.*?)\s*</title>",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline,
            TimeSpan.FromSeconds(2)
        )
        ' Only the first title element is read and its text is entity-decoded; with no title, the
        ' first output line is empty.
        Dim titleMatch As Match = titleRegex.Match(wkHtml)
        If titleMatch.Success Then
            wkTitle = HtmlDecode(titleMatch.Groups("mtitle").Value)
        Else
            wkTitle = ""
        End If
        ' Trailing ' - <board name>' suffixes for two board sites are stripped together with
        ' surrounding whitespace; any other title is kept unchanged.
        wkTitle = Regex.Replace(wkTitle, "\s*-\s*5ちゃんねる掲示板\s*$", "", RegexOptions.IgnoreCase).Trim()
        wkTitle = Regex.Replace(wkTitle, "\s*-\s*したらば掲示板\s*$", "", RegexOptions.IgnoreCase).Trim()

        ' wkHead accumulates the whole result: the title line, a separator, one block per post and
        ' the summary footer. Its text is what the function returns.
        Dim wkHead As New System.Text.StringBuilder
        ' タイトル部
        wkHead.Append(wkTitle).Append(vbCrLf).Append(wkLine)

        ' コメント解析正規表現
        Dim brRegex As New Regex(
            "(?is)<br\s*/?>",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline
        )
        ' Must run before aTagRegex: a link wrapping only an image would otherwise be reduced to
        ' its inner <img> tag, which tagRegex then deletes, losing the URL. Only double-quoted
        ' href values are matched.
        Dim imgLinkRegex As New Regex(
            "(?is)<a[^>]*href=""(?<u>[^""]+)""[^>]*>\s*<img[^>]*>\s*</a>",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline
        )
        ' Keeps only the link text and drops the href of ordinary links; lazy matching ends each
        ' link at the first </a>.
        Dim aTagRegex As New Regex(
            "(?is)<a\b[^>]*>(?<t>[\s\S]*?)</a>",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline
        )
        Dim tagRegex As New Regex(
            "(?is)<[^>]+>",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline
        )
        ' Each CRLF, lone CR or lone LF counts as one break. A run of three or more, e.g.
        ' \r\n\r\n\r\n, becomes a single blank line (two CRLFs).
        Dim multiNewLine As New Regex("(\r\n|\r|\n){3,}", RegexOptions.Singleline) ' 3行以上を詰める
        ' In multiline mode $ matches before \n, so the \r? lookahead also removes spaces, tabs,
        ' full-width spaces and NBSPs that sit just before a CRLF.
        Dim trailingSpaces As New Regex("(?m)[ \t　\u00A0]+(?=\r?$)", RegexOptions.Multiline)
        ' Keeps only the reply anchor from a fragment such as >5">>>5, which becomes >>5.
        Dim hideAnchorRegex As New Regex(
            ">\s*\d+""\s*>\s*(>>>?\d+)",
            RegexOptions.IgnoreCase
        )
        ' Matches a post date: four-digit year/month/day, a parenthesised weekday or other text,
        ' whitespace, then hh:mm:ss with an optional fraction. Header parsing for list-item posts
        ' splits the name off at this match.
        Dim headerDateRegex As New Regex(
            "(?<d>\d{4}/\d{2}/\d{2}\([^)]+\)\s+\d{2}:\d{2}:\d{2}(?:\.\d+)?)",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline
        )
        ' Removes a leading post number and the whitespace after it from a header line.
        Dim headerNumberLeadingRegex As New Regex(
            "^\s*\d+\s+",
            RegexOptions.Multiline
        )
        ' Each parenthesised group, with its surrounding whitespace, is replaced by one space, so
        ' 'Anon (xx) ' becomes 'Anon' after trimming.
        Dim headerParenContentRegex As New Regex(
            "\s*\([^)]*\)\s*",
            RegexOptions.IgnoreCase
        )

        ' Used only on Shitaraba bodies. It drops whole lines shaped like a post header (number,
        ' full-width colon, then a date and time), so header-like lines do not remain in a body.
        Dim shitarabaDateIdRegex As New Regex(
            "(?m)^\s*\d+\s*：.*?\d{4}/\d{2}/\d{2}\([^)]*\)\s+\d{2}:\d{2}:\d{2}.*$",
            RegexOptions.Multiline
        )

        ' boardType ends up in the footer; it stays 'unknown' only on the early zero-result return
        ' below.
        boardType = "unknown"
        Dim isShitaraba As Boolean = False
        ' Shitaraba is recognised only when the declared charset is EUC-JP. Any one of the markers
        ' then suffices: a comment_ id, the board name, its host name, or a <dt><a name="N">
        ' header.
        If wkCharset = "EUC-JP" OrElse wkCharset = "EUC_JP" Then
            isShitaraba = wkHtml.IndexOf("id=""comment_", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                          wkHtml.IndexOf("したらば掲示板", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                          wkHtml.IndexOf("jbbs.shitaraba.net", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                          Regex.IsMatch(wkHtml, "(?is)<dt>\s*<a\s+name=""\d+""", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Else
            isShitaraba = False
        End If

        If isShitaraba Then
            boardType = "Shitaraba"
            ' Reply-preview lists are removed first, so their dt/dd pairs are not picked up by the
            ' entry regex as separate posts.
            wkHtml = Regex.Replace(wkHtml,
                 "(?is)<dl\s+class=""rep-comment""[^>]*>.*?</dl>",
                 "",
                 RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' 見出し/本文の両方から数値IDのコメントを抽出
            wkHtml = Regex.Replace(wkHtml, "(?s)<!--.*?-->", "")
            ' 旧形式はコメントアウトされているので、マッチを避ける。
            Dim shitarabaEntryRegexOld As String =
                "(?s)<dt\s+id=""comment_(?<mnumber>\d+)""[^>]*>.*?<b>(?<mname>[^<]*?)</b>.*?：\s*(?<mdate>[^<\r\n]+).*?</dt>\s*<dd[^>]*>\s*(?<minfo>.*?)\s*</dd>"
            ' New-form entry: <dt><a name="N">N</a>, an optional name label, then a lazily
            ' captured name. The name stops at the first date label, or at a full-width colon
            ' followed by a year or a deleted-post marker. The date is either that marker or the
            ' dated form, and an ID is optional. The body runs from <dd> to the </dd> that is
            ' followed by the next <dt>, </dl> or the end of text.
            Dim shitarabaEntryRegexNew As String =
                "(?ms)<dt>\s*<a\s+name=""(?<mnumber>\d+)""[^>]*>\d+</a>\s*(?:名前\s*[:：]\s*|：\s*)?(?<mname>[\s\S]*?)(?=\s*(?:投稿日\s*[:：]|投稿日\s*：|投稿\s*日\s*[:：]|：\s*(?:\d{4}/|あぼ[ー～〜]ん)))\s*(?:(?:投稿日|投稿日)\s*[:：]\s*|投稿日\s*：\s*|投稿\s*日\s*[:：]\s*|：\s*)(?<mdate>(?:あぼ[ー～〜]ん|\d{4}/\d{2}/\d{2}\([^)]+\)\s*\d{2}:\d{2}:\d{2}(?:\.\d+)?))\s*(?:ID\s*[:：]\s*(?<mid>\S+))?.*?</dt>\s*<dd[^>]*>\s*(?<minfo>[\s\S]*?)\s*</dd>(?=\s*(?:<dt>|</dl>|\z))"

            ' The new pattern is used whenever a <dt><a name="digits"> header exists, otherwise
            ' the old id="comment_N" form. A match running past 12 seconds throws
            ' RegexMatchTimeoutException, which regularExp does not catch, so it reaches the
            ' caller.
            Dim shitarabaEntryRegex As New Regex(
                If(Regex.IsMatch(wkHtml, "(?is)<dt>\s*<a\s+name=""\d+""", RegexOptions.IgnoreCase Or RegexOptions.Singleline),
                   shitarabaEntryRegexNew,
                   shitarabaEntryRegexOld),
                RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline,
                TimeSpan.FromSeconds(12)
            )
            ' Keyed by post number, so posts come out in ascending order whatever their order in
            ' the page. A number seen twice keeps the last match, because the indexer overwrites.
            Dim shitaraba As New SortedDictionary(Of Integer, Tuple(Of String, String, String))()
            For Each shitarabaMatch As Match In shitarabaEntryRegex.Matches(wkHtml)
                Dim numStr As String = shitarabaMatch.Groups("mnumber").Value.Trim()
                Dim number As Integer
                ' A number too large for Integer fails TryParse, and that post is dropped without
                ' notice.
                If Integer.TryParse(numStr, number) Then
                    Dim nameText As String = shitarabaMatch.Groups("mname").Value
                    ' Name markup is reduced to link text, all tags are dropped, entities are
                    ' decoded, and one trailing half- or full-width colon is removed, e.g. 'Anon：'
                    ' becomes 'Anon'.
                    nameText = aTagRegex.Replace(nameText, "${t}")
                    nameText = tagRegex.Replace(nameText, "")
                    nameText = HtmlDecode(nameText).Trim()
                    nameText = Regex.Replace(nameText, "[:：]\s*$", "")

                    Dim dateText As String = shitarabaMatch.Groups("mdate").Value
                    dateText = tagRegex.Replace(dateText, "")
                    dateText = HtmlDecode(dateText).Trim()

                    Dim infoSource As String = shitarabaMatch.Groups("b").Value
                    If String.IsNullOrEmpty(infoSource) Then
                        infoSource = shitarabaMatch.Groups("minfo").Value
                    End If
                    ' Raw line breaks in the source are deleted first, so only <br> tags produce
                    ' line breaks in the body; source formatting newlines would otherwise add
                    ' extra lines.
                    Dim info As String = Regex.Replace(infoSource, "\r\n|\r|\n", "")
                    info = brRegex.Replace(info, vbCrLf)
                    info = imgLinkRegex.Replace(info, "${u}")
                    info = aTagRegex.Replace(info, "${t}")

                    info = tagRegex.Replace(info, "")

                    info = HtmlDecode(info)
                    ' Any line breaks introduced by HtmlDecode, such as from &#10;, are normalised
                    ' to CRLF.
                    info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)

                    ' Here the anchor cleanup runs on decoded text, whereas the other layouts
                    ' apply it to raw HTML before tags are stripped.
                    info = hideAnchorRegex.Replace(info, "$1")
                    info = shitarabaDateIdRegex.Replace(info, "")
                    info = info.Replace("javascript:void(0);", "")
                    ' Collapsing runs before trailing spaces are removed, so a line holding only
                    ' spaces breaks a run. 'a\r\n \r\n\r\nb' keeps all three breaks here, while
                    ' the MIMIZUN order below collapses it to one blank line.
                    info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                    info = trailingSpaces.Replace(info, "")
                    info = info.Trim()
                    ' Tuple fields are name, date and body in that order, as read by the output
                    ' loop below.
                    shitaraba(number) = Tuple.Create(nameText, dateText, info)
                End If
            Next
            For Each rec In shitaraba
                ' Record layout shared with regularExpSelect: 'N 名前：@name@投稿日：date', CRLF, body,
                ' CRLF, separator. The @ marks delimit the name, and regularExpSelect strips them
                ' again before parsing.
                wkHead.Append(vbCrLf).Append(rec.Key.ToString()).Append(" 名前：@").Append(rec.Value.Item1).Append("@投稿日：").Append(rec.Value.Item2).Append(vbCrLf).Append(rec.Value.Item3).Append(vbCrLf).Append(wkLine)
            Next

            ' pageMaxNumber is the highest post number read; with no posts it stays 0 and no gaps
            ' are computed.
            pageMaxNumber = 0
            If shitaraba.Count > 0 Then
                For Each rec In shitaraba
                    If rec.Key > pageMaxNumber Then
                        pageMaxNumber = rec.Key
                    End If
                Next
            End If

            ' Every number from 1 to the maximum that was not read counts as missing. Posts 1, 2
            ' and 5 give maximum 5 and missing 3 and 4, and numbers below the first post on the
            ' page count too.
            Dim shitarabaMissing As New List(Of Integer)()
            If pageMaxNumber > 0 Then
                For n As Integer = 1 To pageMaxNumber
                    If Not shitaraba.ContainsKey(n) Then
                        shitarabaMissing.Add(n)
                    End If
                Next
            End If

            ' Summary line: the highest number and the number of posts actually read.
            wkHead.Append(vbCrLf).Append("最大レス番: ").Append(pageMaxNumber.ToString()).Append("、取得件数: ").Append(shitaraba.Count.ToString())
            If shitarabaMissing.Count > 0 Then
                Dim maxMissing As Integer = 200
                ' At most 200 missing numbers are listed; limit is the smaller of the count and
                ' 200.
                Dim limit As Integer = If(shitarabaMissing.Count < maxMissing, shitarabaMissing.Count, maxMissing)
                Dim missTexts As New List(Of String)()
                For i As Integer = 0 To limit - 1
                    missTexts.Add(shitarabaMissing(i).ToString())
                Next
                wkHead.Append("、欠番推定: ")
                Dim shitarabaColumn As Integer = 0
                For Each token As String In missTexts
                    If shitarabaColumn > 0 Then
                        wkHead.Append("、")
                        ' shitarabaColumn counts the numbers already written. The separator before
                        ' the 26th, 51st and so on is followed by a line break, giving 25 numbers
                        ' per line.
                        If shitarabaColumn Mod 25 = 0 Then
                            wkHead.Append(vbCrLf)
                        End If
                    End If
                    wkHead.Append(token)
                    shitarabaColumn += 1
                Next
                wkHead.Append(vbCrLf)
                ' The remainder is summarised: 230 missing numbers list the first 200 and append
                ' '…(他30件)'.
                If shitarabaMissing.Count > maxMissing Then
                    wkHead.Append("…(他").Append((shitarabaMissing.Count - maxMissing).ToString()).Append("件)")
                End If
            End If
            ' The fetch time is local time from DateTime.Now, followed by the layout name.
            wkHead.Append(" 取得年月日(").Append(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")).Append(")").Append(" " & boardType)
            ' Any run of three or more CRLFs anywhere in the text, bodies included, is reduced to
            ' one blank line.
            outHead = Regex.Replace(wkHead.ToString(), "(" & vbCrLf & "){3,}", vbCrLf & vbCrLf)

        Else
            ' MIMIZUN needs both a specific archive path string in the page and a contributor div
            ' opening with an <a name="N">. Pages with only one of the two fall through to the
            ' generic layouts.
            If wkHtml.IndexOf("mimizun.com/log/2ch/", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso
               Regex.IsMatch(wkHtml, "(?is)<div\b[^>]*\bclass\s*=\s*[""']contributor[""'][^>]*>\s*<a\s+name\s*=\s*[""']\d+[""']", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline) Then
                boardType = "MIMIZUN"
                ' Each post is a contributor div followed by a res div holding the body. The
                ' contributor div holds anchor N, '：', an optional handle span, the name, '：', and
                ' the date either inside <time> or as plain text. The body ends at the </div> just
                ' before the next contributor div or the end of text. Both mdate alternatives
                ' share one name, which .NET allows; whichever matched supplies the value.
                Dim mimizunRegex As New Regex(
                    "(?is)<div\b[^>]*\bclass\s*=\s*[""']contributor[""'][^>]*>\s*<a\s+name\s*=\s*[""'](?<mnumber>\d+)[""'][^>]*>.*?</a>\s*：\s*(?:<span\b[^>]*\bclass\s*=\s*[""']handle[""'][^>]*>\s*)?(?<mname>[\s\S]*?)(?:\s*</span>)?\s*：\s*(?:(?:<time\b[^>]*>(?<mdate>[\s\S]*?)</time>)|(?<mdate>[^<]*?))\s*</div>\s*<div\b[^>]*\bclass\s*=\s*[""']res[""'][^>]*>\s*(?<minfo>[\s\S]*?)\s*</div>(?=\s*<div\b[^>]*\bclass\s*=\s*[""']contributor[""']|\z)",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.Singleline,
                    TimeSpan.FromSeconds(12)
                )
                Dim mimizun As New SortedDictionary(Of Integer, Tuple(Of String, String, String))()
                For Each mimMatch As Match In mimizunRegex.Matches(wkHtml)
                    Dim numStr As String = mimMatch.Groups("mnumber").Value.Trim()
                    Dim number As Integer
                    If Integer.TryParse(numStr, number) Then
                        Dim nameText As String = mimMatch.Groups("mname").Value
                        nameText = aTagRegex.Replace(nameText, "${t}")
                        nameText = tagRegex.Replace(nameText, "")
                        nameText = HtmlDecode(nameText).Trim()
                        ' Runs of whitespace in names, and below in dates, become single spaces.
                        nameText = Regex.Replace(nameText, "\s+", " ")

                        Dim dateText As String = mimMatch.Groups("mdate").Value
                        dateText = tagRegex.Replace(dateText, "")
                        dateText = HtmlDecode(dateText).Trim()
                        dateText = Regex.Replace(dateText, "\s+", " ")

                        Dim infoSource As String = mimMatch.Groups("minfo").Value
                        ' Unlike the Shitaraba path, raw newlines in the body are kept; they end
                        ' up as CRLF after normalisation, alongside those from <br>.
                        Dim info As String = hideAnchorRegex.Replace(infoSource, "$1")
                        info = brRegex.Replace(info, vbCrLf)
                        info = imgLinkRegex.Replace(info, "${u}")
                        info = aTagRegex.Replace(info, "${t}")
                        info = tagRegex.Replace(info, "")
                        info = HtmlDecode(info)
                        info = info.Replace("javascript:void(0);", "")
                        info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)
                        ' Trailing spaces are removed before collapsing here, so whitespace-only
                        ' lines join runs of breaks and get collapsed too.
                        info = trailingSpaces.Replace(info, "")
                        info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                        info = info.Trim()
                        mimizun(number) = Tuple.Create(nameText, dateText, info)
                    End If
                Next

                For Each rec In mimizun
                    ' Same record layout as the Shitaraba branch, so regularExpSelect parses both
                    ' alike.
                    wkHead.Append(vbCrLf).Append(rec.Key.ToString()).Append(" 名前：@").Append(rec.Value.Item1).Append("@投稿日：").Append(rec.Value.Item2).Append(vbCrLf).Append(rec.Value.Item3).Append(vbCrLf).Append(wkLine)
                Next

                pageMaxNumber = 0
                If mimizun.Count > 0 Then
                    For Each rec In mimizun
                        If rec.Key > pageMaxNumber Then
                            pageMaxNumber = rec.Key
                        End If
                    Next
                End If

                Dim mimMissing As New List(Of Integer)()
                If pageMaxNumber > 0 Then
                    For n As Integer = 1 To pageMaxNumber
                        If Not mimizun.ContainsKey(n) Then
                            mimMissing.Add(n)
                        End If
                    Next
                End If

                wkHead.Append(vbCrLf).Append("最大レス番: ").Append(pageMaxNumber.ToString()).Append("、取得件数: ").Append(mimizun.Count.ToString())
                If mimMissing.Count > 0 Then
                    Dim maxMissing As Integer = 200
                    Dim limit As Integer = If(mimMissing.Count < maxMissing, mimMissing.Count, maxMissing)
                    wkHead.Append("、欠番推定: ")
                    Dim displayColumn As Integer = 0
                    ' Same 25-per-line gap layout as the Shitaraba footer, written straight from
                    ' the integer list.
                    For i As Integer = 0 To limit - 1
                        If displayColumn > 0 Then
                            wkHead.Append("、")
                            If displayColumn Mod 25 = 0 Then
                                wkHead.Append(vbCrLf)
                            End If
                        End If
                        wkHead.Append(mimMissing(i).ToString())
                        displayColumn += 1
                    Next
                    wkHead.Append(vbCrLf)
                    If mimMissing.Count > maxMissing Then
                        wkHead.Append("…(他").Append((mimMissing.Count - maxMissing).ToString()).Append("件)")
                    End If
                End If
                wkHead.Append(" 取得年月日(").Append(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")).Append(") ").Append(boardType)
                outHead = Regex.Replace(wkHead.ToString(), "(" & vbCrLf & "){3,}", vbCrLf & vbCrLf)
            Else
                ' dl.thread 形式を最優先で判定する。
                Dim postStartRegex As New Regex(
                    "(?is)(?:<(?:div|article)\b[^>]*\bclass=""[^""]*\b(?:clear\s+)?post\b[^""]*""[^>]*>|<li\b[^>]*\bid\s*=\s*""res_\d+""[^>]*\bclass=""[^""]*\bthreadview_response\b[^""]*""[^>]*>)",
                    RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                    TimeSpan.FromSeconds(10)
                )
                ' Counts only div containers with the word post in their class, for the ITEST
                ' check.
                Dim postDivRegex As New Regex(
                    "(?is)<div\b[^>]*\bclass=""[^""]*\bpost\b[^""]*""[^>]*>",
                    RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                    TimeSpan.FromSeconds(10)
                )
                ' Checked first; when it holds, the post counts below are never computed.
                Dim isDlThread As Boolean = Regex.IsMatch(wkHtml, "(?is)<dl\b[^>]*\bclass\s*=\s*[""'][^""']*\bthread\b[^""']*[""']", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                ' True when the page has dt post headers in either anchor form or as '<dt>N：';
                ' this keeps such pages out of NEW.
                Dim hasDtHeader As Boolean = Regex.IsMatch(wkHtml, "(?is)<dt>\s*<a\s+name=""\d+""", RegexOptions.IgnoreCase Or RegexOptions.Singleline) OrElse
                                                  Regex.IsMatch(wkHtml, "(?is)<dt><a\s+name=", RegexOptions.IgnoreCase Or RegexOptions.Singleline) OrElse
                                                  Regex.IsMatch(wkHtml, "(?is)<dt>\s*\d+\s*：", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim newCount As Integer = 0
                Dim itestCount As Integer = 0
                If isDlThread Then
                    boardType = "DL"
                Else
                    newCount = postStartRegex.Matches(wkHtml).Count
                    itestCount = postDivRegex.Matches(wkHtml).Count
                    ' Decision order: NEW needs at least as many generic post starts as post divs,
                    ' at least one of them, and no dt headers. Otherwise ITEST applies when post
                    ' divs exist, otherwise OLD when dt headers exist. With 10 post divs and no dt
                    ' headers, 10 >= 10 gives NEW; the same page with dt headers gives ITEST.
                    If newCount >= itestCount AndAlso newCount > 0 AndAlso Not hasDtHeader Then
                        boardType = "NEW"
                    ElseIf itestCount >= newCount AndAlso itestCount > 0 Then
                        boardType = "ITEST"
                    ElseIf hasDtHeader Then
                        boardType = "OLD"
                    Else
                        ' With no recognised layout the function returns at once with boardType
                        ' 'unknown' and a '0件' footer, skipping the CRLF collapsing done on the
                        ' other paths.
                        wkHead.Append(vbCrLf).Append("0件 取得年月日(").Append(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")).Append(")").Append(" " & boardType)
                        Return wkHead.ToString()
                    End If
                End If

                ' Tuple fields are name, date, ID and body; an empty ID is left out of the output.
                Dim posts As New SortedDictionary(Of Integer, Tuple(Of String, String, String, String))
                If boardType = "DL" Then
                    ' dl.thread 形式: dt に名前#IDなど、dd に本文が入る。
                    ' 例: <dt>1 名前:... 投稿日:... ID:xxxx </dt><dd>... <br> ...</dd>
                    ' DT 内はリンクやメタタグが含まれるため、タグを取り除いた後にレス番号、日時、IDを抽出して整形する。
                    Dim dlPairRegex As New Regex(
                        "(?is)<dt\b[^>]*>(?<h>[\s\S]*?)</dt>\s*<dd\b[^>]*>(?<b>[\s\S]*?)(?=<dt\b|</dl>|\z)",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                        TimeSpan.FromSeconds(15)
                    )
                    ' After tags are stripped, the header must start with digits; pairs without a
                    ' leading number are skipped.
                    Dim dlNum As New Regex("^\s*(?<n>\d+)", RegexOptions.Singleline)
                    Dim dlHeadDate As New Regex("(?<d>\d{4}/\d{2}/\d{2}\([^)]+\)\s*\d{2}:\d{2}:\d{2}(?:\.\d+)?)", RegexOptions.Singleline)
                    ' IDs are limited to letters, digits, '+', '/' and '.'; any other character
                    ' ends the ID.
                    Dim dlHeadId As New Regex("\bID[:：]\s*(?<i>[A-Za-z0-9+/\.]+)", RegexOptions.Singleline)
                    For Each pairMatch As Match In dlPairRegex.Matches(wkHtml)
                        ' DT と DD を取得
                        Dim dtRaw As String = pairMatch.Groups("h").Value
                        Dim bodyRaw As String = pairMatch.Groups("b").Value
                        ' DT 部からタグを除去し、レス番号・日時・IDを抽出
                        Dim tmpHead As String = dtRaw
                        ' The header is flattened to one line: <br> becomes a space, tags are
                        ' dropped, entities decoded and whitespace runs collapsed. The number,
                        ' date and ID regexes therefore work on plain text.
                        tmpHead = Regex.Replace(tmpHead, "<br\s*/?>", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        tmpHead = Regex.Replace(tmpHead, "<[^>]+>", "")
                        tmpHead = HtmlDecode(tmpHead)
                        tmpHead = Regex.Replace(tmpHead, "\s+", " ").Trim()
                        Dim nMatch As Match = dlNum.Match(tmpHead)
                        Dim numValue As Integer
                        If nMatch.Success AndAlso Integer.TryParse(nMatch.Groups("n").Value, numValue) Then
                            ' 日時
                            Dim dStr As String = ""
                            ' A header without a date or ID leaves an empty string instead of
                            ' skipping the post.
                            Dim dMatch As Match = dlHeadDate.Match(tmpHead)
                            If dMatch.Success Then
                                dStr = dMatch.Groups("d").Value.Trim()
                            End If
                            ' ID
                            Dim idStr As String = ""
                            Dim iMatch As Match = dlHeadId.Match(tmpHead)
                            If iMatch.Success Then
                                idStr = iMatch.Groups("i").Value.Trim()
                            End If
                            ' 名前
                            Dim nameStr As String = ExtractNameDL(tmpHead)
                            If String.IsNullOrEmpty(nameStr) Then
                                nameStr = "SYSTEM"
                            End If
                            ' 本文整形
                            Dim body As String = bodyRaw
                            ' Same order as the Shitaraba body: source newlines are dropped, so
                            ' only <br> breaks lines.
                            body = Regex.Replace(body, "\r\n|\r|\n", "")
                            body = brRegex.Replace(body, vbCrLf)
                            body = imgLinkRegex.Replace(body, "${u}")
                            body = aTagRegex.Replace(body, "${t}")
                            body = tagRegex.Replace(body, "")
                            body = HtmlDecode(body)
                            body = body.Replace("javascript:void(0);", "")
                            body = Regex.Replace(body, "\r\n|\r|\n", vbCrLf)
                            body = hideAnchorRegex.Replace(body, "$1")
                            body = multiNewLine.Replace(body, vbCrLf & vbCrLf)
                            body = trailingSpaces.Replace(body, "")
                            body = body.Trim()
                            posts(numValue) = Tuple.Create(nameStr, dStr, idStr, body)
                        End If
                    Next

                ElseIf boardType = "NEW" Then
                    ' Each chunk runs from one container start tag to just before the next
                    ' container, </body> or the end. The lookahead is zero-width, so the next
                    ' container is not consumed and every post gets its own chunk.
                    Dim newPostRegex As New Regex(
                        "(?is)<(?:li|div|article)\b[^>]*\bclass=""[^""]*\b(?:threadview_response|clear\s+)?post\b[^""]*""[^>]*>.*?(?=<(?:li|div|article)\b[^>]*\bclass=""[^""]*\b(?:threadview_response|clear\s+)?post\b[^""]*""[^>]*>|</body>|\z)",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                        TimeSpan.FromSeconds(10)
                    )
                    ' The post number comes from whichever of three sources appears first in the
                    ' chunk: a postid span, an id attribute whose value is digits with an optional
                    ' res_ or post_ prefix, or data-resnum. Leading zeros are skipped, so
                    ' id="res_007" gives 7.
                    Dim newPostIdRegex As New Regex(
                        "(?is)(<span\b[^>]*\bclass=""postid""[^>]*>\s*0*(?<n>\d+)\s*</span>|\bid\s*=\s*""(?:res_|post_)?0*(?<n>\d+)""|\bdata-resnum\s*=\s*""0*(?<n>\d+)"")",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline
                    )
                    ' An 'ID:' prefix inside data-userid is dropped, so data-userid="ID:abc" gives
                    ' abc.
                    Dim dataUserIdRegex As New Regex(
                        "data-userid=""(?:(?:ID:)?)?(?<id>[^""]+)""",
                        RegexOptions.IgnoreCase
                    )
                    ' Name and date are taken only from these exact span markups; a missing name
                    ' becomes SYSTEM and a missing date stays empty.
                    Dim newPostNameRegex As New Regex(
                        "(?is)<span\s+class=""postusername""><b>(?<n>[\s\S]*?)</b></span>",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline
                    )
                    Dim newPostDateRegex As New Regex(
                        "(?is)<span\s+class=""date"">(?<d>[\s\S]*?)</span>",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline
                    )
                    ' The body is the leftmost of four container forms in the chunk: a
                    ' post-content section, a threadview_response_body div, a post-content div, or
                    ' the first section inside a post article. Div bodies end at the first </div>
                    ' after their start tag.
                    Dim newPostBodyRegex As New Regex(
                        "(?is)(<section\b[^>]*class=""[^""]*\bpost-content\b[^""]*""[^>]*>(?<b>[\s\S]*?)</section>|<div\b[^>]*class=""[^""]*\bthreadview_response_body\b[^""]*""[^>]*>(?<b>[\s\S]*?)</div>|<div\b[^>]*class=""[^""]*\bpost-content\b[^""]*""[^>]*>(?<b>[\s\S]*?)</div>|<article\b[^>]*class=""[^""]*\bpost\b[^""]*""[^>]*>[\s\S]*?<section\b[^>]*>(?<b>[\s\S]*?)</section>)",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                        TimeSpan.FromSeconds(15)
                    )
                    For Each postMatch As Match In newPostRegex.Matches(wkHtml)
                        Dim postHtml As String = postMatch.Value
                        Dim postNumberMatch As Match = newPostIdRegex.Match(postHtml)
                        Dim numberText As String = postNumberMatch.Groups("n").Value.Trim()
                        Dim postNumber As Integer
                        If postNumberMatch.Success AndAlso Integer.TryParse(numberText, postNumber) Then
                            Dim userId As String = ""
                            Dim userMatch As Match = dataUserIdRegex.Match(postHtml)
                            If userMatch.Success Then
                                userId = userMatch.Groups("id").Value.Trim()
                            End If

                            Dim nameText As String = ""
                            Dim postNameMatch As Match = newPostNameRegex.Match(postHtml)
                            If postNameMatch.Success Then
                                nameText = postNameMatch.Groups("n").Value
                                nameText = aTagRegex.Replace(nameText, "${t}")
                                nameText = tagRegex.Replace(nameText, "")
                                nameText = HtmlDecode(nameText).Trim()
                            End If
                            If nameText = "" Then
                                nameText = "SYSTEM"
                            End If

                            Dim dateText As String = ""
                            Dim postDateMatch As Match = newPostDateRegex.Match(postHtml)
                            If postDateMatch.Success Then
                                dateText = postDateMatch.Groups("d").Value
                                dateText = tagRegex.Replace(dateText, "")
                                dateText = HtmlDecode(dateText).Trim()
                            End If

                            Dim bodyMatch As Match = newPostBodyRegex.Match(postHtml)
                            Dim postBody As String = bodyMatch.Groups("b").Value
                            If String.IsNullOrEmpty(postBody) Then
                                postBody = bodyMatch.Groups("minfo").Value
                            End If

                            ' Unlike the DL and Shitaraba paths, source newlines are kept and
                            ' become CRLF after decoding.
                            postBody = hideAnchorRegex.Replace(postBody, "$1")
                            postBody = brRegex.Replace(postBody, vbCrLf)
                            postBody = imgLinkRegex.Replace(postBody, "${u}")
                            postBody = aTagRegex.Replace(postBody, "${t}")
                            postBody = tagRegex.Replace(postBody, "")
                            postBody = HtmlDecode(postBody)
                            postBody = postBody.Replace("javascript:void(0);", "")
                            postBody = Regex.Replace(postBody, "\r\n|\r|\n", vbCrLf)
                            postBody = trailingSpaces.Replace(postBody, "")
                            postBody = multiNewLine.Replace(postBody, vbCrLf & vbCrLf)
                            postBody = postBody.Trim()

                            ' First fallback for an empty body: the text of the first span with
                            ' class escaped in the chunk, cleaned the same way.
                            If postBody = "" Then
                                Dim escapedMatch As Match = System.Text.RegularExpressions.Regex.Match(
                                    postHtml,
                                    "(?is)<span\b[^>]*class=""escaped""[^>]*>(?<x>[\s\S]*?)</span>",
                                    System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
                                If escapedMatch.Success Then
                                    postBody = escapedMatch.Groups("x").Value
                                    postBody = brRegex.Replace(postBody, vbCrLf)
                                    postBody = imgLinkRegex.Replace(postBody, "${u}")
                                    postBody = aTagRegex.Replace(postBody, "${t}")
                                    postBody = tagRegex.Replace(postBody, "")
                                    postBody = HtmlDecode(postBody)
                                    postBody = postBody.Replace("javascript:void(0);", "")
                                    postBody = Regex.Replace(postBody, "\r\n|\r|\n", vbCrLf)
                                    postBody = trailingSpaces.Replace(postBody, "")
                                    postBody = multiNewLine.Replace(postBody, vbCrLf & vbCrLf)
                                    postBody = postBody.Trim()
                                End If
                            End If

                            ' Second fallback: find '<div id="N"' anywhere in the page, limit the
                            ' search to the text before the next numbered 'clear post' div, and
                            ' run the body regex there. Searching from idPos + 1 skips the post's
                            ' own tag. For example, idPos 1000 and a neighbour at index 499 of the
                            ' substring give neighborEnd 1500 and a 500-character section; without
                            ' a neighbour the rest of the page is used.
                            If postBody = "" Then
                                Dim idMarker As String = "<div id=""" & postNumber.ToString() & """"
                                ' Only that literal form, with double quotes and the exact spacing
                                ' of idMarker, is found; letter case is ignored.
                                Dim idPos As Integer = wkHtml.IndexOf(idMarker, StringComparison.OrdinalIgnoreCase)
                                If idPos >= 0 Then
                                    Dim neighborEnd As Integer = -1
                                    Dim neighborMatch As Match = System.Text.RegularExpressions.Regex.Match(
                                        wkHtml.Substring(idPos + 1),
                                        "(?is)<div\s+id=""\d+""[^>]*\bclass=""clear\s+post""",
                                        System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
                                    If neighborMatch.Success Then
                                        neighborEnd = idPos + 1 + neighborMatch.Index
                                    End If

                                    Dim postSection As String
                                    If neighborEnd > idPos Then
                                        postSection = wkHtml.Substring(idPos, neighborEnd - idPos)
                                    Else
                                        postSection = wkHtml.Substring(idPos)
                                    End If

                                    Dim fallbackMatch As Match = newPostBodyRegex.Match(postSection)
                                    Dim fallbackBody As String = fallbackMatch.Groups("b").Value
                                    If String.IsNullOrEmpty(fallbackBody) Then
                                        fallbackBody = fallbackMatch.Groups("minfo").Value
                                    End If
                                    If Not String.IsNullOrEmpty(fallbackBody) Then
                                        postBody = fallbackBody
                                        postBody = hideAnchorRegex.Replace(postBody, "$1")
                                        postBody = brRegex.Replace(postBody, vbCrLf)
                                        postBody = imgLinkRegex.Replace(postBody, "${u}")
                                        postBody = aTagRegex.Replace(postBody, "${t}")
                                        postBody = tagRegex.Replace(postBody, "")
                                        postBody = HtmlDecode(postBody)
                                        postBody = postBody.Replace("javascript:void(0);", "")
                                        postBody = Regex.Replace(postBody, "\r\n|\r|\n", vbCrLf)
                                        postBody = trailingSpaces.Replace(postBody, "")
                                        postBody = multiNewLine.Replace(postBody, vbCrLf & vbCrLf)
                                        postBody = postBody.Trim()
                                    End If
                                End If
                            End If

                            ' The post is stored even when every fallback left its body empty.
                            posts(postNumber) = Tuple.Create(nameText, dateText, userId, postBody)
                        End If
                    Next

                    ' When NEW chunking produced nothing but the page uses threadview_response
                    ' items, those list items are parsed directly instead.
                    If posts.Count = 0 AndAlso Regex.IsMatch(wkHtml, "(?is)\bthreadview_response\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then
                        ' Each item is an li with id res_N and a threadview_response class. An
                        ' optional threadview_response_info div serves as the header and the
                        ' threadview_response_body div as the body. An optional 'ID:' value may
                        ' follow the body before </li>.
                        Dim newCommentRegex As New Regex(
                            "(?is)<li\b[^>]*\bid=""res_(?<mnumber>\d+)""[^>]*\bclass=""[^""]*\bthreadview_response\b[^""]*""[^>]*>[\s\S]*?(?:<div\b[^>]*\bclass=""threadview_response_info""[^>]*>(?<mhead>[\s\S]*?)</div>)?[\s\S]*?<div\b[^>]*\bclass=""threadview_response_body""[^>]*>(?<minfo>[\s\S]*?)</div>(?:(?:(?!</li>)[\s\S])*?ID:(?<mid>[^<\s]+))?[\s\S]*?</li>",
                            RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                            TimeSpan.FromSeconds(15)
                        )
                        For Each postMatch As Match In newCommentRegex.Matches(wkHtml)
                            Dim postHtml As String = postMatch.Value
                            Dim numberText As String = postMatch.Groups("mnumber").Value.Trim()
                            Dim postNumber As Integer
                            If Integer.TryParse(numberText, postNumber) Then
                                Dim headContent As String = postMatch.Groups("mhead").Value
                                ' With no info div the whole item is used as the header text, so
                                ' the date search below scans the entire post.
                                If String.IsNullOrEmpty(headContent) Then
                                    headContent = postMatch.Value
                                End If
                                Dim headText As String = headContent
                                headText = brRegex.Replace(headText, vbCrLf)
                                headText = aTagRegex.Replace(headText, "${t}")
                                headText = tagRegex.Replace(headText, "")
                                headText = HtmlDecode(headText)
                                headText = Regex.Replace(headText, "\r\n|\r|\n", vbCrLf).Trim()
                                Dim nameText As String = "SYSTEM"
                                Dim dateText As String = ""
                                ' Header lines are scanned from the last one backwards, and the
                                ' first line containing a date is the one parsed.
                                Dim lines() As String = headText.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                                Dim lastHeadLine As String = ""
                                For i As Integer = lines.Length - 1 To 0 Step -1
                                    If headerDateRegex.IsMatch(lines(i)) Then
                                        lastHeadLine = lines(i).Trim()
                                        Exit For
                                    End If
                                Next
                                If lastHeadLine <> "" Then
                                    Dim dMatch As Match = headerDateRegex.Match(lastHeadLine)
                                    If dMatch.Success Then
                                        dateText = dMatch.Groups("d").Value.Trim()
                                        ' The name is the text before the date, minus a leading
                                        ' post number and any parenthesised parts. For example, '3
                                        ' Anon (xx) ' followed by a date gives 'Anon'; an empty
                                        ' result stays SYSTEM.
                                        Dim namePart As String = lastHeadLine.Substring(0, dMatch.Index).Trim()
                                        namePart = headerNumberLeadingRegex.Replace(namePart, "").Trim()
                                        namePart = headerParenContentRegex.Replace(namePart, " ").Trim()
                                        nameText = namePart.Trim()
                                        If nameText = "" Then
                                            nameText = "SYSTEM"
                                        End If
                                    End If
                                End If
                                ' An ID found after the body is stored; otherwise it stays empty.
                                Dim userId As String = postMatch.Groups("mid").Value.Trim()
                                Dim info As String = postMatch.Groups("minfo").Value
                                info = hideAnchorRegex.Replace(info, "$1")
                                info = brRegex.Replace(info, vbCrLf)
                                info = imgLinkRegex.Replace(info, "${u}")
                                info = aTagRegex.Replace(info, "${t}")
                                info = tagRegex.Replace(info, "")
                                info = HtmlDecode(info)
                                info = info.Replace("javascript:void(0);", "")
                                info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)
                                info = trailingSpaces.Replace(info, "")
                                info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                                info = info.Trim()

                                If info = "" Then
                                    Dim escapedMatch As Match = System.Text.RegularExpressions.Regex.Match(
                                        postHtml,
                                        "(?is)<span\b[^>]*class=""escaped""[^>]*>(?<x>[\s\S]*?)</span>",
                                        System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
                                    If escapedMatch.Success Then
                                        info = escapedMatch.Groups("x").Value
                                        info = brRegex.Replace(info, vbCrLf)
                                        info = imgLinkRegex.Replace(info, "${u}")
                                        info = aTagRegex.Replace(info, "${t}")
                                        info = tagRegex.Replace(info, "")
                                        info = HtmlDecode(info)
                                        info = info.Replace("javascript:void(0);", "")
                                        info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)
                                        info = trailingSpaces.Replace(info, "")
                                        info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                                        info = info.Trim()
                                    End If
                                End If

                                ' Same page-wide '<div id="N"' fallback as in the NEW chunk loop.
                                If info = "" Then
                                    Dim idMarker As String = "<div id=""" & postNumber.ToString() & """"
                                    Dim idPos As Integer = wkHtml.IndexOf(idMarker, StringComparison.OrdinalIgnoreCase)
                                    If idPos >= 0 Then
                                        Dim neighborEnd As Integer = -1
                                        Dim neighborMatch As Match = System.Text.RegularExpressions.Regex.Match(
                                            wkHtml.Substring(idPos + 1),
                                            "(?is)<div\s+id=""\d+""[^>]*\bclass=""clear\s+post""",
                                            System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
                                        If neighborMatch.Success Then
                                            neighborEnd = idPos + 1 + neighborMatch.Index
                                        End If

                                        Dim postSection As String
                                        If neighborEnd > idPos Then
                                            postSection = wkHtml.Substring(idPos, neighborEnd - idPos)
                                        Else
                                            postSection = wkHtml.Substring(idPos)
                                        End If

                                        Dim fallbackMatch As Match = newPostBodyRegex.Match(postSection)
                                        Dim fallbackBody As String = fallbackMatch.Groups("b").Value
                                        If String.IsNullOrEmpty(fallbackBody) Then
                                            fallbackBody = fallbackMatch.Groups("minfo").Value
                                        End If
                                        If Not String.IsNullOrEmpty(fallbackBody) Then
                                            info = fallbackBody
                                            info = hideAnchorRegex.Replace(info, "$1")
                                            info = brRegex.Replace(info, vbCrLf)
                                            info = imgLinkRegex.Replace(info, "${u}")
                                            info = aTagRegex.Replace(info, "${t}")
                                            info = tagRegex.Replace(info, "")
                                            info = HtmlDecode(info)
                                            info = info.Replace("javascript:void(0);", "")
                                            info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)
                                            info = trailingSpaces.Replace(info, "")
                                            info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                                            info = info.Trim()
                                        End If
                                    End If
                                End If
                                posts(postNumber) = Tuple.Create(nameText, dateText, userId, info)
                            End If
                        Next
                    End If

                ElseIf boardType = "ITEST" Then
                    ' Like the list-item regex in the NEW fallback, except that id res_N must
                    ' directly follow the li tag name and the class value must begin with
                    ' threadview_response.
                    Dim itestCommentRegex As New Regex(
                        "(?is)<li\s+id=""res_(?<mnumber>\d+)""[^>]*class=""threadview_response[^""]*""[^>]*>[\s\S]*?(?:<div\b[^>]*class=""threadview_response_info""[^>]*>(?<mhead>[\s\S]*?)</div>)?[\s\S]*?<div\b[^>]*class=""threadview_response_body""[^>]*>(?<minfo>[\s\S]*?)</div>(?:(?:(?!</li>)[\s\S])*?ID:(?<mid>[^<\s]+))?[\s\S]*?</li>",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                        TimeSpan.FromSeconds(15)
                    )
                    Dim itestCommentMatches As MatchCollection = itestCommentRegex.Matches(wkHtml)
                    For Each itestMatch As Match In itestCommentMatches
                        Dim numberText As String = itestMatch.Groups("mnumber").Value.Trim()
                        Dim intNumber As Integer
                        If Integer.TryParse(numberText, intNumber) Then
                            Dim headContent As String = itestMatch.Groups("mhead").Value
                            If String.IsNullOrEmpty(headContent) Then
                                headContent = itestMatch.Value
                            End If
                            Dim headText As String = headContent
                            headText = brRegex.Replace(headText, vbCrLf)
                            headText = aTagRegex.Replace(headText, "${t}")
                            headText = tagRegex.Replace(headText, "")
                            headText = HtmlDecode(headText)
                            headText = Regex.Replace(headText, "\r\n|\r|\n", vbCrLf).Trim()
                            Dim nameText As String = "SYSTEM"
                            Dim dateText As String = ""
                            Dim lines() As String = headText.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                            Dim lastHeadLine As String = ""
                            For i As Integer = lines.Length - 1 To 0 Step -1
                                If headerDateRegex.IsMatch(lines(i)) Then
                                    lastHeadLine = lines(i).Trim()
                                    Exit For
                                End If
                            Next
                            If lastHeadLine <> "" Then
                                Dim dMatch As Match = headerDateRegex.Match(lastHeadLine)
                                If dMatch.Success Then
                                    dateText = dMatch.Groups("d").Value.Trim()
                                    Dim namePart As String = lastHeadLine.Substring(0, dMatch.Index).Trim()
                                    namePart = headerNumberLeadingRegex.Replace(namePart, "").Trim()
                                    namePart = headerParenContentRegex.Replace(namePart, " ").Trim()
                                    nameText = namePart.Trim()
                                    If nameText = "" Then
                                        nameText = "SYSTEM"
                                    End If
                                End If
                            End If

                            ' If the header text held no date, a hidden input named date supplies
                            ' it, decoded and trimmed; its name attribute must come before its
                            ' value attribute.
                            If String.IsNullOrEmpty(dateText) Then
                                Dim dateInputMatch As Match = System.Text.RegularExpressions.Regex.Match(
                                    headContent,
                                    "(?is)<input\b[^>]*\bname\s*=\s*[""']date[""'][^>]*\bvalue\s*=\s*[""'](?<d>[^""']+)[""']",
                                    System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
                                If dateInputMatch.Success Then
                                    dateText = HtmlDecode(dateInputMatch.Groups("d").Value).Trim()
                                End If
                            End If
                            Dim userId As String = itestMatch.Groups("mid").Value.Trim()
                            Dim info As String = itestMatch.Groups("b").Value
                            If String.IsNullOrEmpty(info) Then
                                info = itestMatch.Groups("minfo").Value
                            End If
                            info = hideAnchorRegex.Replace(info, "$1")
                            info = brRegex.Replace(info, vbCrLf)
                            info = imgLinkRegex.Replace(info, "${u}")
                            info = aTagRegex.Replace(info, "${t}")
                            info = tagRegex.Replace(info, "")
                            info = HtmlDecode(info)
                            info = info.Replace("javascript:void(0);", "")
                            info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)
                            info = trailingSpaces.Replace(info, "")
                            info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                            info = info.Trim()
                            posts(intNumber) = Tuple.Create(nameText, dateText, userId, info)
                        End If
                    Next

                ElseIf boardType = "OLD" Then
                    ' Two header forms share the same group names, so each match fills them from
                    ' whichever form matched. The first is anchored by lookbehinds on '<dt><a
                    ' name="N">': the name comes from <b> after '名前：', the date after '投稿日： ' up
                    ' to '<br></dt>', and the body after <dd> up to the line break before </dd>.
                    ' The second takes '<dt>N：' headers with a bold name, a full-width colon and a
                    ' dated timestamp, with the body between <dd> and </dd>.
                    Dim oldPostRegex As New Regex(
                        "(?is)(((?<=<dt><a name="")(?<mnumber>\d+)(?="">)[\s\S]*?(?<=名前：)[\s\S]*?<b>(?<mname>.*?)(?=</b>)[\s\S]*?(?<=投稿日： )(?<mdate>.*?)(?=<br></dt>)[\s\S]*?(?<=<dd>)(?<minfo>.*?)(?=\r?\n</dd>))|(<dt>\s*(?<mnumber>\d+)\s*：[\s\S]*?<b>(?<mname>[\s\S]*?)</b>[\s\S]*?：\s*(?<mdate>\d{4}/\d{2}/\d{2}\([^)]+\)\s+\d{2}:\d{2}:\d{2}(?:\.\d+)?)[\s\S]*?</dt>\s*<dd>(?<minfo>[\s\S]*?)</dd>))",
                        RegexOptions.IgnoreCase Or RegexOptions.Singleline,
                        TimeSpan.FromSeconds(15)
                    )
                    For Each oldMatch As Match In oldPostRegex.Matches(wkHtml)
                        Dim numberText As String = oldMatch.Groups("mnumber").Value.Trim()
                        Dim intNumber As Integer
                        If Integer.TryParse(numberText, intNumber) Then
                            ' Only entity decoding is applied to the name and date here; markup
                            ' inside the <b> tag is kept as is.
                            Dim nameText As String = HtmlDecode(oldMatch.Groups("mname").Value).Trim()
                            Dim dateText As String = HtmlDecode(oldMatch.Groups("mdate").Value).Trim()
                            ' This layout carries no ID, so the ID column stays empty and is
                            ' omitted from the output.
                            Dim userId As String = ""
                            Dim info As String = oldMatch.Groups("minfo").Value
                            info = hideAnchorRegex.Replace(info, "$1")
                            info = brRegex.Replace(info, vbCrLf)
                            info = imgLinkRegex.Replace(info, "${u}")
                            info = aTagRegex.Replace(info, "${t}")
                            info = tagRegex.Replace(info, "")
                            info = HtmlDecode(info)
                            info = info.Replace("javascript:void(0);", "")
                            info = Regex.Replace(info, "\r\n|\r|\n", vbCrLf)
                            info = trailingSpaces.Replace(info, "")
                            info = multiNewLine.Replace(info, vbCrLf & vbCrLf)
                            info = info.Trim()

                            posts(intNumber) = Tuple.Create(nameText, dateText, userId, info)
                        End If
                    Next

                End If

                ' Zero extracted posts give just the '0件' footer after the title, with no number
                ' summary.
                If posts.Count = 0 Then
                    wkHead.Append(vbCrLf).Append("0件 取得年月日(").Append(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")).Append(")").Append(" " & boardType)
                    outHead = wkHead.ToString()
                Else
                    pageMaxNumber = 0
                    ' One pass writes each record in ascending number order and tracks the highest
                    ' number.
                    For Each rec In posts
                        If rec.Key > pageMaxNumber Then
                            pageMaxNumber = rec.Key
                        End If
                        wkHead.Append(vbCrLf).Append(rec.Key.ToString()).Append(" 名前：@").Append(rec.Value.Item1).Append("@投稿日：").Append(rec.Value.Item2)
                        ' The ID is appended after the date with a single space and no 'ID:'
                        ' label.
                        If Not String.IsNullOrEmpty(rec.Value.Item3) Then
                            wkHead.Append(" ").Append(rec.Value.Item3)
                        End If
                        wkHead.Append(vbCrLf).Append(rec.Value.Item4).Append(vbCrLf).Append(wkLine)
                    Next
                    ' Gap listing follows the same rules as the Shitaraba branch: numbers 1 to the
                    ' maximum that were not read, at most 200 shown, 25 per line, and the rest
                    ' counted.
                    Dim postsMissing As New List(Of Integer)()
                    If pageMaxNumber > 0 Then
                        For n As Integer = 1 To pageMaxNumber
                            If Not posts.ContainsKey(n) Then
                                postsMissing.Add(n)
                            End If
                        Next
                    End If
                    wkHead.Append(vbCrLf).Append("最大レス番: ").Append(pageMaxNumber.ToString()).Append("、取得件数: ").Append(posts.Count.ToString())
                    If postsMissing.Count > 0 Then
                        Dim maxMissing As Integer = 200
                        Dim limit As Integer = If(postsMissing.Count < maxMissing, postsMissing.Count, maxMissing)
                        Dim missTexts As New List(Of String)()
                        For i As Integer = 0 To limit - 1
                            missTexts.Add(postsMissing(i).ToString())
                        Next
                        wkHead.Append("、欠番推定: ")
                        Dim postsColumn As Integer = 0
                        For Each token As String In missTexts
                            If postsColumn > 0 Then
                                wkHead.Append("、")
                                If postsColumn Mod 25 = 0 Then
                                    wkHead.Append(vbCrLf)
                                End If
                            End If
                            wkHead.Append(token)
                            postsColumn += 1
                        Next
                        wkHead.Append(vbCrLf)
                        If postsMissing.Count > maxMissing Then
                            wkHead.Append("…(他").Append((postsMissing.Count - maxMissing).ToString()).Append("件)")
                        End If
                    End If
                    wkHead.Append(" 取得年月日(").Append(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")).Append(")").Append(" " & boardType)
                    outHead = Regex.Replace(wkHead.ToString(), "(" & vbCrLf & "){3,}", vbCrLf & vbCrLf)
                End If
            End If
        End If

        Return outHead
    End Function

    ''' <summary>
    ''' Takes a DL header already reduced to one line, drops a leading number only when a half- or
    ''' full-width colon follows it, cuts at the first date, and trims trailing colons. '1：Anon：'
    ''' plus a date gives 'Anon', while '1 Anon 投稿日：' plus a date keeps the number and label as '1
    ''' Anon 投稿日'. With no date, the rest of the header, ID included, is returned.
    ''' </summary>
    Private Function ExtractNameDL(ByVal headerText As String) As String
        Dim s As String = headerText.Trim()
        ' 先頭のレス番号とコロンを除去（例: "1： 名前 [mail]... "）。
        s = Regex.Replace(s, "^\s*\d+\s*[：:]\s*", "", System.Text.RegularExpressions.RegexOptions.Singleline)
        ' 投稿日前までを抽出するため、日付を検出
        Dim m As Match = Regex.Match(s, "\d{4}/\d{2}/\d{2}\([^)]+\)\s*\d{2}:\d{2}:\d{2}(?:\.\d+)?", System.Text.RegularExpressions.RegexOptions.Singleline)
        If m.Success Then
            s = s.Substring(0, m.Index)
        End If
        ' メールアドレスやアンカーなどが含まれているため、そのまま返す
        ' 末尾の記号(：＝等)やトリムを行う
        s = s.Trim().TrimEnd("："c, ":"c).Trim()
        Return s
    End Function

    ''' <summary>
    ''' Filters text produced by regularExp: each record from 'N 名前：' to the next separator is
    ''' parsed, and those whose body contains inWord are rebuilt in order. Matching uses
    ''' String.Contains, so it is ordinal and case-sensitive. Every '@' in the input is removed
    ''' first, including any inside names or bodies.
    ''' </summary>
    Public Function regularExpSelect(ByVal inOldStr As String, ByVal inWord As String, Optional ByVal timeoutMs As Integer = 5000) As String
        Dim outSelStr As String = ""

        Dim workStr As String = inOldStr.Replace("@", "")
        ' Regex.Escape makes the separator a literal end marker, so each body ends at the first
        ' separator after its header.
        Dim lineTemp As String = Regex.Escape(wkLine)

        ' A header must start a line with digits, whitespace and '名前：'. An optional [mail] part
        ' and a labelled 'ID:' are recognised when present; an ID written without the label, as
        ' regularExp writes it, stays inside mdate.
        Dim pattern As String = "(?m)^(?<mnumber>\d+)\s+名前：(?<mname>.*?)(?:\[(?<mmail>[^\]]*)\])?投稿日：(?<mdate>.*?)(?:\s+ID[:：]\s*(?<mid>\S+))?\s*\r?\n(?<minfo>[\s\S]*?)" & lineTemp
        Dim regOptions As System.Text.RegularExpressions.RegexOptions = System.Text.RegularExpressions.RegexOptions.Multiline

        ' An empty word returns the whole text, minus '@', behind a leading CRLF, without any
        ' parsing.
        If inWord = "" Then
            outSelStr = vbCrLf & workStr
            Return outSelStr
        Else
            Try
                ' timeoutMs bounds each matching attempt, and NextMatch continues under the same
                ' limit.
                Dim reg As Regex = New Regex(pattern, regOptions, TimeSpan.FromMilliseconds(timeoutMs))
                Dim selMatch As Match = reg.Match(workStr)
                outSelStr = ""

                While selMatch.Success
                    Dim info = selMatch.Groups("minfo").Value
                    If info.Contains(inWord) Then
                        Dim mnumber = selMatch.Groups("mnumber").Value
                        Dim mname = selMatch.Groups("mname").Value
                        Dim mmail = selMatch.Groups("mmail").Value
                        Dim mdate = selMatch.Groups("mdate").Value
                        Dim midText = selMatch.Groups("mid").Value

                        ' The rebuilt header always includes square brackets, which are empty when
                        ' there was no mail part, plus a labelled ID when one was parsed.
                        outSelStr &= vbCrLf & mnumber & " 名前：" & mname & "[" & mmail & "]投稿日：" & mdate
                        If Not String.IsNullOrEmpty(midText) Then
                            outSelStr &= " ID:" & midText
                        End If
                        outSelStr &= vbCrLf & info
                        ' The captured body already ends with the CRLF that preceded the
                        ' separator, so the separator lands on its own line.
                        outSelStr = outSelStr + wkLine
                    End If

                    selMatch = selMatch.NextMatch()
                End While
            Catch exp As RegexMatchTimeoutException
                outSelStr += wkLine & "タイムアウトしました。"
            Catch e As Exception
                outSelStr += wkLine & "エラーが発生しました：" & e.Message
            End Try
        End If
        Return outSelStr
    End Function

    ''' <summary>
    ''' Files matching stPattern in stRootPath come first, then each subdirectory's results,
    ''' depth-first in the order Directory returns them. An exception such as a denied directory
    ''' propagates and aborts the whole listing.
    ''' </summary>
    Public Function GetFilesMostDeep(ByVal stRootPath As String, ByVal stPattern As String) As String()
        Dim fileCollection = New Specialized.StringCollection()
        For Each stPath As String In System.IO.Directory.GetFiles(stRootPath, stPattern)
            '調査結果ファイルを追加
            fileCollection.Add(stPath)
        Next stPath
        '再帰処理
        For Each stDir As String In System.IO.Directory.GetDirectories(stRootPath)
            Dim listBuff As String() = GetFilesMostDeep(stDir, stPattern)
            If listBuff IsNot Nothing Then
                '取得出来たら追加
                fileCollection.AddRange(listBuff)
            End If
        Next stDir
        ' With no files the bounds are 0 To -1, which in VB gives an empty array rather than
        ' Nothing.
        Dim Strs(0 To fileCollection.Count - 1) As String
        fileCollection.CopyTo(Strs, 0)
        Return Strs
    End Function

    ''' <summary>
    ''' Appends the platform directory separator when it is absent; on Windows 'C:\work' becomes
    ''' 'C:\work\'. An empty string returns "", and so does Nothing, since VB compares Nothing equal
    ''' to "". On any exception the input is returned unchanged.
    ''' </summary>
    Public Function ChkLastDirectorySeparatorChar(ByVal strSrcFolder As String) As String
        Dim toFolder As String = strSrcFolder
        Try
            'フォルダ文字列末尾に"\"がついていないか判定
            If toFolder = "" Then
                Return ""
            End If
            If toFolder(toFolder.Length - 1) <> System.IO.Path.DirectorySeparatorChar Then
                'フォルダ文字列末尾に"\"を追加
                toFolder = toFolder & System.IO.Path.DirectorySeparatorChar
            End If
            Return toFolder
        Catch ex As Exception
            Return strSrcFolder
        End Try
    End Function

    '文字列の文字コードを判定
    '引数byte型配列。戻り値Encoding
    'bytes：文字コードを調べるデータ
    '戻り値：判定された文字コード（不明な時はnull）
    Public Function GetCode(ByVal bytes As Byte()) As System.Text.Encoding
        ' A null array throws here, while an empty array passes every scan and returns ASCII.
        ' Detection runs in stages: binary bytes, ASCII only, ISO-2022-JP escapes, then byte
        ' scores for Shift_JIS, EUC-JP and UTF-8.
        Dim byteLen As Integer = bytes.Length
        Dim b1, b2, b3, b4 As Byte
        Dim isBinary As Boolean = False

        Dim i As Integer
        For i = 0 To byteLen - 1
            b1 = bytes(i)
            ' The whole buffer is scanned even after binary is seen, because a 0x00 followed by a
            ' byte up to 0x7F returns Unicode (UTF-16) at once. Bytes 41 00 42 return Unicode at
            ' the 00, while a 0x00 in the final position only marks binary, thanks to the i <
            ' byteLen - 1 guard.
            If b1 <= &H6 OrElse b1 = &H7F OrElse b1 = &HFF Then
                '制御コードの0x00～0x06,0x7F（BEL以外の制御コード）
                'または0xFFが見つかれば、バイナリ
                isBinary = True
                If b1 = 0 AndAlso i < byteLen - 1 AndAlso bytes(i + 1) <= &H7F Then
                    'バイナリでも、0x00の後にASCII(0x7F以下)が来る場合は、
                    'Unicodeと判断する
                    Return System.Text.Encoding.Unicode
                End If
            End If
        Next i

        ' Binary data without that pattern returns Nothing, so callers must handle an absent
        ' encoding.
        If isBinary Then
            Return Nothing
        End If

        'ISO-2022-JP(JIS)
        Dim isJis As Boolean = True
        For i = 0 To byteLen - 1
            b1 = bytes(i)
            ' Data with no ESC byte and no byte at or above 0x80 returns ASCII; text containing
            ' any ESC byte falls through to the escape search.
            If b1 = &H1B OrElse &H80 <= b1 Then
                'JISに使われていないバイトが見つかれば、ISO-2022-JPではない
                isJis = False
                Exit For
            End If
        Next i

        If isJis Then
            Return System.Text.Encoding.ASCII
        End If

        '各種漢字コードでのバイト数を調べる
        'ISO-2022-JP
        For i = 0 To byteLen - 3
            ' Looks for ESC followed by the listed designation bytes, and the first one found
            ' returns code page 50220. Buffers shorter than three bytes skip this loop.
            b1 = bytes(i)
            b2 = bytes(i + 1)
            b3 = bytes(i + 2)

            If b1 = &H1B Then
                If b2 = &H24 AndAlso b3 = &H40 Then
                    'JIS X 0208-1978
                    Return System.Text.Encoding.GetEncoding(50220)

                ElseIf b2 = &H24 AndAlso b3 = &H42 Then
                    'JIS X 0208-1983
                    Return System.Text.Encoding.GetEncoding(50220)

                ElseIf b2 = &H28 AndAlso (b3 = &H42 OrElse b3 = &H4A) Then
                    'JIS X 0201-1976 Roma or JIS X 0201-1976 Kana
                    Return System.Text.Encoding.GetEncoding(50220)

                ElseIf b2 = &H28 AndAlso b3 = &H49 Then
                    'JIS X 0201-1976 Kana
                    Return System.Text.Encoding.GetEncoding(50220)

                Else
                    ' The four- and six-byte sequences need extra bytes, and these bounds keep
                    ' bytes(i + 3) and bytes(i + 5) in range.
                    If i < byteLen - 3 Then
                        b4 = bytes(i + 3)
                        If b2 = &H24 AndAlso b3 = &H28 AndAlso b4 = &H44 Then
                            'JIS X 0212-1990
                            Return System.Text.Encoding.GetEncoding(50220)

                        ElseIf i < byteLen - 5 _
                                    AndAlso b2 = &H26 AndAlso b3 = &H40 _
                                    AndAlso b4 = &H1B _
                                    AndAlso bytes(i + 4) = &H24 _
                                    AndAlso bytes(i + 5) = &H42 Then
                            'JIS X 0208-1990などを使った交換形式での組
                            Return System.Text.Encoding.GetEncoding(50220)
                        End If
                    End If
                End If
            End If
        Next i

        ' Each counter sums the bytes that fit that encoding's multibyte patterns. The largest
        ' count wins only if it is strictly greater than both others; a tie at the top returns
        ' Nothing.
        Dim sjisCount As Integer = 0
        Dim eucCount As Integer = 0
        Dim utf8Count As Integer = 0

        'Shift JIS
        For i = 0 To byteLen - 2
            b1 = bytes(i)
            b2 = bytes(i + 1)

            '半角カタカナは1バイトなので除外
            If (&H81 <= b1 AndAlso b1 <= &H9F) OrElse _
                (&HE0 <= b1 AndAlso b1 <= &HFC) Then
                If (&H40 <= b2 AndAlso b2 <= &H7E) OrElse _
                    (&H80 <= b2 AndAlso b2 <= &HFC) Then
                    sjisCount += 2
                    ' Changing the For variable inside the loop is allowed in VB; the extra step
                    ' skips the trail byte so it cannot start another pair.
                    i += 1
                End If
            End If
        Next i

        'EUC
        For i = 0 To byteLen - 2
            b1 = bytes(i)
            b2 = bytes(i + 1)

            ' EUC-JP pairs with both bytes in 0xA1–0xFE, or 0x8E followed by a half-width kana
            ' byte, score 2; three-byte 0x8F sequences score 3.
            If (&HA1 <= b1 AndAlso b1 <= &HFE AndAlso _
                    &HA1 <= b2 AndAlso b2 <= &HFE) OrElse _
                (b1 = &H8E AndAlso (&HA1 <= b2 AndAlso b2 <= &HDF)) Then
                '0xA1からから0xFEの間が2バイト続くか、
                '最初に0x8Eがあり、0xA1からから0xDFの間が1バイト来る
                eucCount += 2
                i += 1

            ElseIf i < byteLen - 2 Then
                b3 = bytes(i + 2)
                If b1 = &H8F AndAlso _
                        &HA1 <= b2 AndAlso b2 <= &HFE AndAlso _
                        &HA1 <= b3 AndAlso b3 <= &HFE Then
                    '最初に0x8Fがあり、
                    '0xA1から0xFEの間が2バイト続けば、EUC
                    eucCount += 3
                    i += 2
                End If
            End If
        Next

        'UTF-8
        For i = 0 To byteLen - 2
            b1 = bytes(i)
            b2 = bytes(i + 1)

            ' Two-byte sequences (lead 0xC0–0xDF) score 2 and three-byte ones (lead 0xE0–0xEF)
            ' score 3; four-byte sequences are not counted. E3 81 82 scores 3 here, but only 2 as
            ' Shift_JIS (E3 lead, 81 trail) and 0 as EUC-JP, so UTF-8 is chosen.
            If &HC0 <= b1 AndAlso b1 <= &HDF AndAlso _
                &H80 <= b2 AndAlso b2 <= &HBF Then
                '最初に0xC0から0xDFの間が来て、
                '次に0x80から0xBFが来た場合、UTF-8の可能性が高い。
                utf8Count += 2

                i += 1

            ElseIf i < byteLen - 2 Then
                b3 = bytes(i + 2)
                If &HE0 <= b1 AndAlso b1 <= &HEF AndAlso _
                    &H80 <= b2 AndAlso b2 <= &HBF AndAlso _
                    &H80 <= b3 AndAlso b3 <= &HBF Then
                    '最初に0xE0から0xEFの間が来て、0x80から0xBFが2つ続けば、
                    'UTF-8の可能性が高い
                    utf8Count += 3

                    i += 2
                End If
            End If
        Next i

        'どの漢字コードよりもバイト数が多いものを採用する
        If eucCount > sjisCount AndAlso eucCount > utf8Count Then
            'EUC-JP
            Return System.Text.Encoding.GetEncoding(51932)

        ElseIf sjisCount > eucCount AndAlso sjisCount > utf8Count Then
            'Shift JIS
            Return System.Text.Encoding.GetEncoding(932)

        ElseIf utf8Count > eucCount AndAlso utf8Count > sjisCount Then
            'UTF-8
            Return System.Text.Encoding.UTF8

        Else
            '不明
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reads a page as EUC-JP and keeps the text after the title line. It deletes script, select,
    ''' style, comment, list and div blocks, turns &lt;br&gt; into CRLF, and strips remaining tags
    ''' and every ASCII space. The result is returned after a round trip through Shift_JIS bytes.
    ''' </summary>
    Public Function ConvertHtmlToSjis(ByVal htmlFilePath As String) As String

        ' HTMLファイルをEUC-JPからShift-JISに変換
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
        Dim htmlContent As String = System.IO.File.ReadAllText(htmlFilePath, System.Text.Encoding.GetEncoding("EUC-JP"))

        Dim fTitle As String = ""
        Dim FSrc As String = ""
        ' Group 0 runs from the title text to the end of the document. Group 1 is everything after
        ' the rest of the line holding </title>, since '.' without Singleline stops at a newline.
        ' With no title both stay empty, and the result is empty.
        Dim titleMatch As Match = System.Text.RegularExpressions.Regex.Match(htmlContent, "(?<=<title>)[\s\S]*?(?=</title>)(?:.*)([\s\S]*)", RegexOptions.None)
        If titleMatch.Success Then
            fTitle = titleMatch.Groups(0).Value
            FSrc = titleMatch.Groups(1).Value
        End If
        ' Shows a message box with the three lengths, so the call blocks until it is dismissed and
        ' needs an interactive session.
        MsgBox(fTitle.Length & "/" & FSrc.Length & "/" & htmlContent.Length)

        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "<script\b[^>]*>([\s\S]*?)</script>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "<select[^>]*>([\s\S]*?)</select>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "(?s)\<style\b[^>]*\>(.*?)\</style\>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "\<!--[\s\S]*?--\>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "<ul\b[^>]*>([\s\S]*?)</ul>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "<div\b[^>]*>([\s\S]*?)</div>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "(?s)<div class=\""header-menu\"".*?\>.*?</div>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "(?s)\<div\s+class=\""limit-over\"".*?\>(.*?)\<h1.*?>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        ' Only the exact lowercase '<br>' is converted here; other forms are removed later as
        ' tags, without a line break.
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "<br>", vbCrLf, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "\r\n|\r|\n", vbCrLf, System.Text.RegularExpressions.RegexOptions.Multiline)
        ' One non-overlapping pass halves runs of doubled CRLFs, so four CRLFs become two and
        ' blank lines can remain.
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, vbCrLf & vbCrLf, vbCrLf, System.Text.RegularExpressions.RegexOptions.Multiline)
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, "\<.*?\>", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)
        ' Removes every ASCII space, including those between words; full-width spaces stay.
        FSrc = System.Text.RegularExpressions.Regex.Replace(FSrc, " ", String.Empty, System.Text.RegularExpressions.RegexOptions.Multiline)

        Dim UTF8 As System.Text.Encoding = System.Text.Encoding.UTF8
        Dim EUCJP As System.Text.Encoding = System.Text.Encoding.GetEncoding("EUC-JP")
        Dim SJIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Dim utfBytes() As Byte = UTF8.GetBytes(FSrc)
        Dim eucBytes() As Byte = EUCJP.GetBytes(FSrc)

        ' Characters with no Shift_JIS mapping are replaced by the encoding's fallback character
        ' during Convert.
        Dim sjisBytes() As Byte = System.Text.Encoding.Convert(EUCJP, SJIS, eucBytes)
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetString(sjisBytes)


    End Function

    ''' <summary>
    ''' Removes at most one trailing backslash, so 'a\\' becomes 'a\'; Nothing as input throws on
    ''' EndsWith.
    ''' </summary>
    Public Function RemoveTrailingBackslash(inputString As String) As String
        ' 文字列の末尾がバックスラッシュかチェック
        If inputString.EndsWith("\") Then
            ' 末尾のバックスラッシュを除去
            Return inputString.Substring(0, inputString.Length - 1)
        Else
            ' 条件に合致しない場合、元の文字列をそのまま返す
            Return inputString
        End If
    End Function


End Module
