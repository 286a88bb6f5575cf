Imports _5chLogChanger

Public Class TextTests
    ''' <summary>
    ''' Two pages are opened with autosave on; each is expected to land in the save folder as a .txt
    ''' with the page's base name (one.html becomes one.txt), while the page opened last stays on
    ''' screen.
    ''' </summary>
    <Fact>
    Public Sub Open_ConvertsEachPage_ShowsTheLast_AndAutosavesIntoTheTree()
        Dim pages As String = NewDir()
        Dim saveDir As String = NewDir()
        Dim p1 As String = WritePage(pages, "one.html", DlThreadPage("一番目のスレ", "うどん"))
        Dim p2 As String = WritePage(pages, "two.html", DlThreadPage("二番目のスレ", "そば", "ラーメン"))
        ' The settings text supplies SavePath, which is where autosave writes and what the tree
        ' shows as its root.
        Dim f = OpenMain("[Settings]" & vbLf & "SavePath=" & saveDir & vbLf)
        Try
            f.chkAutoSave.Checked = True
            ' The paths are passed in this order, so two.html is the page expected to remain
            ' displayed.
            Run(f, "OpenHtmlFiles", New Object() {New String() {p1, p2}})
            Dim shown As String = CType(Field(f, "txtThread"), TextBox).Text
            Assert.StartsWith("二番目のスレ", shown)
            Assert.Contains("ラーメン", shown)
            ' Reading the saved file with Sjis() must give exactly the displayed text, so autosave
            ' writes the box contents unchanged.
            Assert.Equal(shown, File.ReadAllText(Path.Combine(saveDir, "two.txt"), Sjis()))
            Assert.StartsWith("一番目のスレ", File.ReadAllText(Path.Combine(saveDir, "one.txt"), Sjis()))
            Assert.Equal({"one.txt", "two.txt"}, f.treeVwExp.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            Assert.Equal("two.txt", f.treeVwExp.SelectedNode.Text)
            ' The current-file field ends on the last saved file, which is the file the overwrite
            ' command writes to.
            Assert.Equal(Path.Combine(saveDir, "two.txt"), Field(f, "strFileFullpath"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Without a SavePath setting, autosave stops with exactly one message, shows nothing and
    ''' leaves the pages folder holding only the source page.
    ''' </summary>
    <Fact>
    Public Sub Open_WithAutosaveAndNoSaveFolder_GivesAMessageAndWritesNothing()
        Dim pages As String = NewDir()
        Dim p1 As String = WritePage(pages, "one.html", DlThreadPage("スレ", "本文"))
        Dim f = OpenMain()
        Try
            f.chkAutoSave.Checked = True
            Using answer As New DialogAnswerer()
                Run(f, "OpenHtmlFiles", New Object() {New String() {p1}})
                Assert.Single(answer.Texts)
            End Using
            Assert.Equal("", CType(Field(f, "txtThread"), TextBox).Text)
            Assert.Equal({"one.html"}, Directory.GetFiles(pages).Select(Function(p) Path.GetFileName(p)).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Overwrite_WritesShownTextToCurrentFile_AndClearForgetsIt()
        Dim saveDir As String = NewDir()
        Dim p1 As String = WritePage(NewDir(), "log.html", DlThreadPage("スレ", "本文"))
        ' Autosave stays off here, yet overwrite is expected to write log.txt in the save folder,
        ' so opening alone must set the current file.
        Dim f = OpenMain("[Settings]" & vbLf & "SavePath=" & saveDir & vbLf)
        Try
            Run(f, "OpenHtmlFiles", New Object() {New String() {p1}})
            Dim box = CType(Field(f, "txtThread"), TextBox)
            box.Text = "書き換えた本文"
            f.OverWriteSToolStripMenuItem.PerformClick()
            Assert.Equal("書き換えた本文", File.ReadAllText(Path.Combine(saveDir, "log.txt"), Sjis()))

            ' Clear empties the box and sets the current-file field back to Nothing.
            f.btnClear.PerformClick()
            Assert.Equal("", box.Text)
            Assert.Null(Field(f, "strFileFullpath"))
        Finally
            f.Close()
        End Try
    End Sub
End Class
