Imports System.Text
Imports _5chLogChanger

Public Class ConvertTests
    <Fact>
    Public Sub RegularExp_DlThreadUtf8_GivesTitlePostsAndSummary()
        Dim page As String = WritePage(NewDir(), "a.html", DlThreadPage("テストスレ", "本文その一<br>二行目", "本文その二"))
        Dim log As String = Module1.regularExp(page)
        Dim lines As String() = log.Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal("テストスレ", lines(0))
        Assert.Equal(Module1.wkLine, lines(1))
        Assert.Equal("1 名前：@名無しさん@投稿日：2024/01/02(火) 10:00:00.00 id0", lines(2))
        Assert.Equal("本文その一", lines(3))
        Assert.Equal("二行目", lines(4))
        Assert.StartsWith("最大レス番: 2、取得件数: 2 取得年月日(", lines.Last())
        Assert.EndsWith(" DL", lines.Last())
    End Sub
End Class
