Imports System.ComponentModel
Imports System.Drawing
Imports _5chLogChanger

Public Class TreeTests
    ' save folder: a.txt, b.txt (taken name), sub/c.txt
    Private Shared Function OpenOnFolder(ByRef saveDir As String) As frmMain
        saveDir = NewDir()
        Directory.CreateDirectory(Path.Combine(saveDir, "sub"))
        File.WriteAllText(Path.Combine(saveDir, "a.txt"), "ログＡ", Sjis())
        File.WriteAllText(Path.Combine(saveDir, "b.txt"), "ログＢ", Sjis())
        File.WriteAllText(Path.Combine(saveDir, "sub", "c.txt"), "ログＣ", Sjis())
        Return OpenMain("[Settings]" & vbLf & "SavePath=" & saveDir & vbLf)
    End Function

    Private Shared Function Node(f As frmMain, fullPath As String) As TreeNode
        ' Nodes.Find matches keys at every level and Single demands exactly one match, so each
        ' node's key is expected to be its full path.
        Return f.treeVwExp.Nodes.Find(fullPath, True).Single()
    End Function

    ' Right-click: the menu opens on the node under the pointer.
    Private Shared Function OpenMenuOn(f As frmMain, n As TreeNode) As Boolean
        ' Two pixels inside the node's bounds keeps the point on the node rather than on its edge.
        Return OpenMenuAt(f, New Point(n.Bounds.X + 2, n.Bounds.Y + 2))
    End Function

    Private Shared Function OpenMenuAt(f As frmMain, p As Point) As Boolean
        ' The real pointer is moved, converted from tree client coordinates to screen coordinates,
        ' because the opening handler is expected to read the pointer position.
        Cursor.Position = f.treeVwExp.PointToScreen(p)
        Dim e As New CancelEventArgs()
        ' The handler is called directly with fresh event args; Cancel set to True afterwards
        ' means the menu would not open.
        Run(f, "ContextMenuStrip1_Opening", f.ContextMenuStrip1, e)
        Return Not e.Cancel
    End Function

    <Fact>
    Public Sub Tree_ListsFoldersAndLogsWithIcons_MenuFitsTheNode()
        Dim saveDir As String = Nothing
        Dim f = OpenOnFolder(saveDir)
        Try
            Dim root As TreeNode = f.treeVwExp.Nodes.Cast(Of TreeNode).Single()
            ' Folders come before files: sub is listed first although a.txt sorts ahead of it by
            ' name.
            Assert.Equal({"sub", "a.txt", "b.txt"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            ' Image index 0 marks a folder and 2 a log file.
            Assert.Equal({0, 2}, {root.Nodes(0).ImageIndex, root.Nodes(1).ImageIndex})
            Assert.Equal("c.txt", root.Nodes(0).Nodes(0).Text)
            Assert.Same(f.ImageList1, f.treeVwExp.ImageList)

            Assert.True(OpenMenuOn(f, root.Nodes(1)))
            Assert.Same(root.Nodes(1), f.treeVwExp.SelectedNode)
            ' On a file node, open, move and rename are all enabled.
            Assert.True(f.開くToolStripMenuItem.Enabled And f.フォルダに移動ToolStripMenuItem.Enabled And f.リネームToolStripMenuItem.Enabled)
            Assert.True(OpenMenuOn(f, root.Nodes(0)))
            ' On a folder node, open and move are off but delete stays on; on the root, rename and
            ' delete are both off.
            Assert.False(f.開くToolStripMenuItem.Enabled Or f.フォルダに移動ToolStripMenuItem.Enabled)
            Assert.True(f.削除ToolStripMenuItem.Enabled)
            Assert.True(OpenMenuOn(f, root))
            Assert.False(f.リネームToolStripMenuItem.Enabled Or f.削除ToolStripMenuItem.Enabled)
            ' A point five pixels above the bottom of the tree is expected to hit no node, so the
            ' menu is cancelled.
            Assert.False(OpenMenuAt(f, New Point(5, f.treeVwExp.ClientSize.Height - 5)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MenuItems_OpenCreateMoveRenameDelete_ChangeDiskAndTree()
        Dim saveDir As String = Nothing
        Dim f = OpenOnFolder(saveDir)
        Try
            Dim a As String = Path.Combine(saveDir, "a.txt")
            f.treeVwExp.SelectedNode = Node(f, a)
            f.開くToolStripMenuItem.PerformClick()
            Assert.Equal("ログＡ", CType(Field(f, "txtThread"), TextBox).Text)
            Assert.Equal(a, Field(f, "strFileFullpath"))

            ' The answerer supplies the folder name; with a.txt selected, the new folder is made
            ' beside it in the save folder and becomes the selected node.
            Using New DialogAnswerer("新フォルダ")
                f.フォルダ作成ToolStripMenuItem.PerformClick()
            End Using
            Dim made As String = Path.Combine(saveDir, "新フォルダ")
            Assert.True(Directory.Exists(made))
            Assert.Same(Node(f, made), f.treeVwExp.SelectedNode)

            Dim c As String = Path.Combine(saveDir, "sub", "c.txt")
            f.treeVwExp.SelectedNode = Node(f, c)
            Using New DialogAnswerer() ' the folder dialog opens at the save folder
                f.フォルダに移動ToolStripMenuItem.PerformClick()
            End Using
            ' Accepting the dialog at its start folder moves c.txt up from sub into the save
            ' folder, and the original is gone.
            Assert.True(File.Exists(Path.Combine(saveDir, "c.txt")))
            Assert.False(File.Exists(c))

            f.treeVwExp.SelectedNode = Node(f, a)
            Using New DialogAnswerer("d.txt")
                f.リネームToolStripMenuItem.PerformClick()
            End Using
            Dim d As String = Path.Combine(saveDir, "d.txt")
            Assert.True(File.Exists(d))
            ' The renamed file's node is selected afterwards and is found under its new full path.
            Assert.Same(Node(f, d), f.treeVwExp.SelectedNode)

            Dim subDir As String = Path.Combine(saveDir, "sub")
            f.treeVwExp.SelectedNode = Node(f, subDir)
            ' Deleting a folder shows one message naming its path; afterwards the folder and its
            ' contents are gone from both disk and tree.
            Using answer As New DialogAnswerer()
                f.削除ToolStripMenuItem.PerformClick()
                Assert.Contains(subDir, answer.Texts.Single())
            End Using
            Assert.False(Directory.Exists(subDir))
            Assert.Empty(f.treeVwExp.Nodes.Find(subDir, True))

            f.treeVwExp.SelectedNode = Node(f, d)
            Using New DialogAnswerer()
                f.削除ToolStripMenuItem.PerformClick()
            End Using
            Assert.False(File.Exists(d))
            Assert.Empty(f.treeVwExp.Nodes.Find(d, True))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' An empty name and a name already used by b.txt must both leave every file and its content
    ''' untouched.
    ''' </summary>
    <Fact>
    Public Sub Rename_EmptyOrTakenName_ChangesNothing()
        Dim saveDir As String = Nothing
        Dim f = OpenOnFolder(saveDir)
        Try
            Dim a As String = Path.Combine(saveDir, "a.txt")
            f.treeVwExp.SelectedNode = Node(f, a)
            Using answer As New DialogAnswerer("")
                f.リネームToolStripMenuItem.PerformClick()
                ' With an empty name only the prompt itself appears, with no further message.
                Assert.Single(answer.Texts)
            End Using
            Using answer As New DialogAnswerer("b.txt")
                f.リネームToolStripMenuItem.PerformClick()
                Assert.Equal(2, answer.Texts.Count) ' the prompt, then the name-taken message
            End Using
            Assert.Equal("ログＡ", File.ReadAllText(a, Sjis()))
            Assert.Equal("ログＢ", File.ReadAllText(Path.Combine(saveDir, "b.txt"), Sjis()))
            ' Still three files in all: a.txt, b.txt and sub/c.txt.
            Assert.Equal(3, Directory.GetFiles(saveDir, "*", SearchOption.AllDirectories).Length)
        Finally
            f.Close()
        End Try
    End Sub
End Class
