Imports System.Drawing
Imports _5chLogChanger

Public Class SettingsTests
    <Fact>
    Public Sub Load_AppliesSavedSettings()
        Dim saveDir As String = NewDir()
        Directory.CreateDirectory(Path.Combine(saveDir, "sub", "deep"))
        ' The font uses the "name, size, style=" format, FontColor is given as R, G, B, the other
        ' colours are given by name, and the menu flags are 1.
        Dim f = OpenMain("[Settings]" & vbLf & "SavePath=" & saveDir & vbLf &
                         "Font=DejaVu Sans, 12pt, style=Bold" & vbLf & "FontColor=10, 20, 30" & vbLf &
                         "BackColor=Yellow" & vbLf & "HighlightColor=Blue" & vbLf &
                         "MovetoTrash=1" & vbLf & "TreeVwExp=1" & vbLf & "UserAgent=TestAgent/2.0" & vbLf)
        Try
            Assert.Equal(saveDir, f.txtSavePath.Text)
            ' The font and both colours must reach the private txtThread box as well as the result
            ' box.
            For Each box As TextBoxBase In {CType(Field(f, "txtThread"), TextBoxBase), f.rtxtWResult}
                Assert.Equal(12.0F, box.Font.Size)
                Assert.True(box.Font.Bold)
                Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), box.ForeColor.ToArgb())
                Assert.Equal(Color.Yellow.ToArgb(), box.BackColor.ToArgb())
            Next
            Assert.Equal(Color.Blue, Field(f, "gHighlightColor"))
            Assert.True(f.ゴミ箱移動ToolStripMenuItem.Checked)
            Assert.False(f.物理削除ToolStripMenuItem.Checked)
            Assert.True(f.展開しないToolStripMenuItem.Checked)
            Assert.False(f.展開するToolStripMenuItem.Checked)
            Assert.Equal("TestAgent/2.0", f.txtUserAgent.Text)
            Assert.Equal("TestAgent/2.0", Field(f, "gUserAgent"))
            ' 展開しない: the tree shows the save folder, not expanded below it
            Assert.Equal("sub", f.treeVwExp.Nodes(0).Nodes(0).Text)
            Assert.True(f.treeVwExp.Nodes(0).IsExpanded)
            Assert.False(f.treeVwExp.Nodes(0).Nodes(0).IsExpanded)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Load_BringsOffScreenBoundsBackOnScreen_AndClosingSavesThem()
        ' Bounds far off every screen: the form must keep its 800x600 size but move until it meets
        ' the primary working area, and closing must write the moved position back in the same "x,
        ' y, w, h" form.
        Dim f = OpenMain("[Settings]" & vbLf & "Bounds=-5000, -5000, 800, 600" & vbLf)
        Dim shown As Rectangle = f.Bounds
        f.Close()
        Assert.Equal(New Size(800, 600), shown.Size)
        Assert.True(Screen.PrimaryScreen.WorkingArea.IntersectsWith(shown))
        Assert.Equal($"{shown.X}, {shown.Y}, 800, 600", New ClsIni(IniPath).GetProfileString("Settings", "Bounds", ""))
    End Sub

    <Fact>
    Public Sub MenuChoice_IsCheckedAndKeptInIni()
        Dim f = OpenMain()
        Try
            ' Each menu click must check its item, uncheck its partner and write the choice to the
            ' ini at once, before the form closes.
            f.ゴミ箱移動ToolStripMenuItem.PerformClick()
            f.展開しないToolStripMenuItem.PerformClick()
            Assert.True(f.ゴミ箱移動ToolStripMenuItem.Checked)
            Assert.False(f.物理削除ToolStripMenuItem.Checked)
            Assert.Equal(1, Field(f, "gMovetoTrashFlg"))
            ' Typing into the user-agent box alone, with no button pressed, must update gUserAgent
            ' and the ini.
            f.txtUserAgent.Text = "Typed/1"
            Assert.Equal("Typed/1", Field(f, "gUserAgent"))
            Dim ini As New ClsIni(IniPath)
            Assert.Equal("1", ini.GetProfileString("Settings", "MovetoTrash", ""))
            Assert.Equal("1", ini.GetProfileString("Settings", "TreeVwExp", ""))
            Assert.Equal("Typed/1", ini.GetProfileString("Settings", "UserAgent", ""))
        Finally
            f.Close()
        End Try
    End Sub
End Class
