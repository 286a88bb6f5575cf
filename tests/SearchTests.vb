Imports System.Drawing
Imports _5chLogChanger

Public Class SearchTests
    ' Logs written by regularExp from pages, as the program writes them.
    Private Shared Function LogFolder() As String
        ' Each page goes through regularExp and is saved as its base name plus .txt in Shift_JIS,
        ' so the search reads real logs: alpha has three posts and beta has one.
        Dim saveDir As String = NewDir()
        Dim pages As String = NewDir()
        For Each page In {WritePage(pages, "alpha.html", DlThreadPage("アルファ", "猫が好き", "犬が好き", "猫と犬")),
                          WritePage(pages, "beta.html", DlThreadPage("ベータ", "猫です"))}
            File.WriteAllText(Path.Combine(saveDir, Path.GetFileNameWithoutExtension(page) & ".txt"), Module1.regularExp(page), Sjis())
        Next
        Return saveDir
    End Function

    <Fact>
    Public Sub Search_ShowsOnlyHitsFromMatchingLogs_KeywordColoured()
        Dim f = OpenMain("[Settings]" & vbLf & "SavePath=" & LogFolder() & vbLf & "HighlightColor=Blue" & vbLf)
        Try
            ' The thread name alpha must keep beta.txt out, and 猫 must hit posts 1 and 3 of alpha
            ' but not post 2.
            f.txtThreadName.Text = "alpha"
            f.txtSearch.Text = "猫"
            f.btnSearch.PerformClick()
            Dim result As String = f.rtxtWResult.Text
            Assert.Contains("alpha.txt", result)
            Assert.DoesNotContain("beta.txt", result)
            ' The log's "名前：@名無しさん@投稿日：" header is expected here as "名前：名無しさん[]投稿日：", followed by
            ' its body on the next line.
            Assert.Contains("1 名前：名無しさん[]投稿日：2024/01/02(火) 10:00:00.00 id0" & vbCrLf & "猫が好き", result)
            Assert.Contains("猫と犬", result)
            Assert.DoesNotContain("犬が好き", result)
            Assert.Contains("2件", f.StsStrip1.Text)
            Dim at As Integer = result.IndexOf("猫と犬")
            ' Only the keyword characters are coloured: 猫 at the start of 猫と犬 must be Blue, and 犬
            ' two characters on must not be.
            f.rtxtWResult.Select(at, 1)
            Assert.Equal(Color.Blue.ToArgb(), f.rtxtWResult.SelectionColor.ToArgb())
            f.rtxtWResult.Select(at + 2, 1)
            Assert.NotEqual(Color.Blue.ToArgb(), f.rtxtWResult.SelectionColor.ToArgb())
            ' A search with hits adds both the thread name and the keyword to their autocomplete
            ' histories.
            Assert.Contains("alpha", f.txtThreadName.AutoCompleteCustomSource.Cast(Of String))
            Assert.Contains("猫", f.txtSearch.AutoCompleteCustomSource.Cast(Of String))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Search_NoMatchingLog_GivesAMessageAndNoResult()
        Dim f = OpenMain("[Settings]" & vbLf & "SavePath=" & LogFolder() & vbLf)
        Try
            ' With gamma no log matches, so exactly one message box must appear, the result must
            ' stay empty and the keyword must not enter its history.
            f.txtThreadName.Text = "gamma"
            f.txtSearch.Text = "猫"
            Using answer As New DialogAnswerer()
                f.btnSearch.PerformClick()
                Assert.Single(answer.Texts)
            End Using
            Assert.Equal("", f.rtxtWResult.Text)
            Assert.Empty(f.txtSearch.AutoCompleteCustomSource)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HistoryClear_EmptiesOnlyItsOwnHistory()
        Dim f = OpenMain()
        Try
            f.txtThreadName.AutoCompleteCustomSource.Add("スレ")
            f.txtSearch.AutoCompleteCustomSource.Add("語")
            ' Button1 must clear only the thread-name history; Button2 then clears the keyword
            ' history.
            f.Button1.PerformClick()
            Assert.Empty(f.txtThreadName.AutoCompleteCustomSource)
            Assert.Single(f.txtSearch.AutoCompleteCustomSource)
            f.Button2.PerformClick()
            Assert.Empty(f.txtSearch.AutoCompleteCustomSource)
        Finally
            f.Close()
        End Try
    End Sub
End Class
