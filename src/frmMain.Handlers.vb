Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Every ini key used by LoadSetting, SaveSetting and CheckLicense lives under this single
    ''' section.
    ''' </summary>
    Private Const SETTINGS As String = "Settings"
    ' 試用期間（日）
    Private Const TRIAL_DAYS As Integer = 30

    '**************************************************************
    ' 共通
    '**************************************************************

    ''' <summary>
    ''' 長い処理の間、ボタン・入力・メニューを無効にする。コンテナ単位で切り替えるので、
    ''' 個々のコントロールの Enabled はそのまま残る。
    ''' </summary>
    Private Sub FormCtl(ByVal flg As Boolean)
        MenuStrip1.Enabled = flg
        spcMain.Enabled = flg
        ' btnDirOpen sits directly on the form, outside spcMain, so it needs its own switch.
        btnDirOpen.Enabled = flg
    End Sub

    ' ファイル名に使えない文字を "_" に置き換える
    Private Function GetSafeFileName(ByVal name As String) As String
        ' The fixed list is merged with the system's invalid characters, so "a/b?c" becomes
        ' "a_b_c".
        For Each c As Char In "\/:*?""<>|" & New String(Path.GetInvalidFileNameChars())
            name = name.Replace(c, "_"c)
        Next
        Return name
    End Function

    ''' <summary>
    ''' HTMLファイルを regularExp で変換し、outDir が空でなければ同じベース名の .txt を
    ''' Shift_JIS で書き出す。mode 1 は変換結果を txtThread にも表示する。
    ''' </summary>
    Private Function htmlRead(ByVal files As String(), ByVal outDir As String, ByVal mode As Integer) As Task
        ' The maximum is the file count, so each converted file advances the bar by exactly one.
        ProgressBar1.Maximum = files.Length
        ProgressBar1.Value = 0
        For Each htmlFile As String In files
            Dim logText As String = regularExp(htmlFile)
            If outDir <> "" Then
                ' The output reuses the input's base name, so "abc.html" becomes "abc.txt" in
                ' outDir, and an existing file of that name is overwritten.
                File.WriteAllText(Path.Combine(outDir, Path.GetFileNameWithoutExtension(htmlFile) & ".txt"), logText, System.Text.Encoding.GetEncoding("shift_jis"))
            End If
            If mode = 1 Then
                ' When several files are opened, only the last file's text remains visible.
                txtThread.Text = logText
            End If
            ProgressBar1.Value += 1
            ' The loop runs on the UI thread without yielding, so Refresh forces the bar to
            ' repaint now. The function returns an already completed task, which means all work is
            ' done before it returns.
            ProgressBar1.Refresh()
        Next
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' 保存先フォルダからツリーを作り直す。ノードの Name はフルパス。
    ''' </summary>
    Private Sub TreeSettingUpd(ByVal selectPath As String)
        ' Redrawing is suspended while every node is removed and rebuilt, and EndUpdate below
        ' resumes it.
        treeVwExp.BeginUpdate()
        treeVwExp.Nodes.Clear()
        If txtSavePath.Text <> "" AndAlso Directory.Exists(txtSavePath.Text) Then
            Dim rootNode As TreeNode = AddFolderNode(treeVwExp.Nodes, txtSavePath.Text)
            ' A value of 0 expands the whole tree; any other value expands only the root folder.
            If gTreeVwExpFlg = 0 Then
                treeVwExp.ExpandAll()
            Else
                rootNode.Expand()
            End If
            ' Node keys are full paths, so selectPath must match a node's full path exactly, and
            ' the search covers all levels.
            Dim found As TreeNode() = treeVwExp.Nodes.Find(If(selectPath, ""), True)
            If found.Length > 0 Then
                treeVwExp.SelectedNode = found(0)
            End If
        End If
        treeVwExp.EndUpdate()
    End Sub

    Private Function AddFolderNode(ByVal nodes As TreeNodeCollection, ByVal folderPath As String) As TreeNode
        ' Key is the full path and text is the folder name; image 0 is shown normally and image 1
        ' when selected.
        Dim node As TreeNode = nodes.Add(folderPath, New DirectoryInfo(folderPath).Name, 0, 1)
        For Each subFolder As String In Directory.GetDirectories(folderPath).OrderBy(Function(p) p)
            AddFolderNode(node.Nodes, subFolder)
        Next
        ' Subfolders are added first through recursion, then this folder's .txt files. Each group
        ' is sorted by path, and other file types never appear in the tree.
        For Each logFile As String In Directory.GetFiles(folderPath, "*.txt").OrderBy(Function(p) p)
            node.Nodes.Add(logFile, Path.GetFileName(logFile), 2, 2)
        Next
        Return node
    End Function

    ''' <summary>
    ''' Fills the UI message strings, including those on Form2's default instance. frmMain_Load
    ''' calls it first so later code finds them set.
    ''' </summary>
    Public Sub JapSet()
        SetupScreenMsg = "セットアップ画面を起動します。"
        ExitMsg = "アプリケーションを終了しますか？"
        RegistrationMsg = "登録しますか？"
        DeletionMsg = "削除しますか？"
        DesktopSwitchoverMsg = "デスクトップを切り替えます。"
        ExpirationOfaTerm = "試用期間が終了しました。巡回を使うにはライセンスを登録して下さい。"
        Form2.fm2Msg1 = "登録キーを入力して下さい。"
        Form2.fm2Msg2 = "登録キーが違います。"
        Form2.fm2Msg3 = "登録しました。アプリケーションを再起動します。"
    End Sub

    '**************************************************************
    ' 設定（ini）
    '**************************************************************

    ' ini の値を型に合わせて読む。無ければ value はそのまま
    Private Function LoadSetting(Of T)(ByVal key As String, ByRef value As T) As Boolean
        ' A missing key and an empty value both give "", so the method returns False and the
        ' caller's current value stays as its default.
        Dim s As String = Ini.GetProfileString(SETTINGS, key, "")
        If s = "" Then Return False
        ' Parsing with the invariant culture matches SaveSetting, so a stored value round-trips
        ' through the same type converter on any locale. Malformed text throws.
        value = CType(TypeDescriptor.GetConverter(GetType(T)).ConvertFromInvariantString(s), T)
        Return True
    End Function

    Private Sub SaveSetting(ByVal key As String, ByVal value As Object)
        ' The converter comes from the runtime type of value, so an Integer 1 is stored as "1".
        Ini.WriteProfileString(SETTINGS, key, TypeDescriptor.GetConverter(value).ConvertToInvariantString(value))
    End Sub

    Private Sub ApplyTextLook()
        ' The conversion view and the search results always share one font and set of colors.
        For Each box As TextBoxBase In {txtThread, rtxtWResult}
            box.Font = selectedFont
            box.ForeColor = selectFontColor
            box.BackColor = selectBackColor
        Next
    End Sub

    ''' <summary>
    ''' Each pair shows exactly one check for 0 or 1; any other stored value leaves both items
    ''' unchecked.
    ''' </summary>
    Private Sub CheckMenus()
        物理削除ToolStripMenuItem.Checked = (gMovetoTrashFlg = 0)
        ゴミ箱移動ToolStripMenuItem.Checked = (gMovetoTrashFlg = 1)
        展開するToolStripMenuItem.Checked = (gTreeVwExpFlg = 0)
        展開しないToolStripMenuItem.Checked = (gTreeVwExpFlg = 1)
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        JapSet()
        ' Passing a property ByRef copies it back after the call, so Text stays as it was when the
        ' key is absent.
        LoadSetting("SavePath", txtSavePath.Text)
        ' The designer's look is captured first so that it serves as the default for any key the
        ' ini lacks.
        selectedFont = txtThread.Font
        selectFontColor = txtThread.ForeColor
        selectBackColor = txtThread.BackColor
        LoadSetting("Font", selectedFont)
        LoadSetting("FontColor", selectFontColor)
        LoadSetting("BackColor", selectBackColor)
        ApplyTextLook()
        LoadSetting("HighlightColor", gHighlightColor)
        LoadSetting("MovetoTrash", gMovetoTrashFlg)
        LoadSetting("TreeVwExp", gTreeVwExpFlg)
        CheckMenus()
        ' When the stored value differs from the current text, the assignment raises TextChanged.
        ' That handler sets gUserAgent and writes the value back to the ini.
        LoadSetting("UserAgent", txtUserAgent.Text)
        Dim savedBounds As Rectangle
        ' The window rectangle is only replaced when one was saved.
        If LoadSetting("Bounds", savedBounds) Then
            Bounds = NormalizeToVisible(savedBounds)
        End If
        ' Records txtWebUrl's original background before any other code changes it.
        gOldBackColor = txtWebUrl.BackColor
        treeVwExp.ImageList = ImageList1
        treeVwExp.ContextMenuStrip = ContextMenuStrip1
        ' The license state is decided before the grid and the tree are loaded.
        CheckLicense()
        LoadDataIntoDataGridView()
        TreeSettingUpd("")
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' When the window is minimized or maximized, RestoreBounds provides its normal-size
        ' rectangle, so the next start restores a usable size.
        SaveSetting("Bounds", If(WindowState = FormWindowState.Normal, Bounds, RestoreBounds))
    End Sub

    Private Sub フォントToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles フォントToolStripMenuItem.Click
        ' ShowColor lets the same dialog also pick the text color.
        FontDialog1.ShowColor = True
        FontDialog1.Font = selectedFont
        FontDialog1.Color = selectFontColor
        ' Cancelling leaves the look and the ini untouched.
        If FontDialog1.ShowDialog() <> DialogResult.OK Then Return
        selectedFont = FontDialog1.Font
        selectFontColor = FontDialog1.Color
        SaveSetting("Font", selectedFont)
        SaveSetting("FontColor", selectFontColor)
        ApplyTextLook()
    End Sub

    Private Sub 背景色ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 背景色ToolStripMenuItem.Click
        ColorDialog1.Color = selectBackColor
        If ColorDialog1.ShowDialog() <> DialogResult.OK Then Return
        selectBackColor = ColorDialog1.Color
        SaveSetting("BackColor", selectBackColor)
        ApplyTextLook()
    End Sub

    Private Sub ハイライト色ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ハイライト色ToolStripMenuItem.Click
        ' Only searches run after this change use the new color; highlights already shown keep the
        ' old one.
        ColorDialog1.Color = gHighlightColor
        If ColorDialog1.ShowDialog() <> DialogResult.OK Then Return
        gHighlightColor = ColorDialog1.Color
        SaveSetting("HighlightColor", gHighlightColor)
    End Sub

    Private Sub 削除設定_Click(sender As Object, e As EventArgs) Handles 物理削除ToolStripMenuItem.Click, ゴミ箱移動ToolStripMenuItem.Click
        ' One handler serves both items, and the sender decides the value: 1 for the recycle bin,
        ' 0 for permanent deletion.
        gMovetoTrashFlg = If(sender Is ゴミ箱移動ToolStripMenuItem, 1, 0)
        SaveSetting("MovetoTrash", gMovetoTrashFlg)
        CheckMenus()
    End Sub

    Private Sub 起動時のツリー_Click(sender As Object, e As EventArgs) Handles 展開するToolStripMenuItem.Click, 展開しないToolStripMenuItem.Click
        ' The choice takes effect on the next TreeSettingUpd, not on the current tree.
        gTreeVwExpFlg = If(sender Is 展開しないToolStripMenuItem, 1, 0)
        SaveSetting("TreeVwExp", gTreeVwExpFlg)
        CheckMenus()
    End Sub

    Private Sub btnDirOpen_Click(sender As Object, e As EventArgs) Handles btnDirOpen.Click
        Using dlg As New FolderBrowserDialog With {.SelectedPath = txtSavePath.Text}
            If dlg.ShowDialog() <> DialogResult.OK Then Return
            txtSavePath.Text = dlg.SelectedPath
        End Using
        ' The folder is only saved and the tree only rebuilt after the dialog returns OK.
        SaveSetting("SavePath", txtSavePath.Text)
        TreeSettingUpd("")
    End Sub

    ''' <summary>
    ''' Runs on every keystroke, so the ini is rewritten once per change.
    ''' </summary>
    Private Sub txtUserAgent_TextChanged(sender As Object, e As EventArgs) Handles txtUserAgent.TextChanged
        gUserAgent = txtUserAgent.Text
        SaveSetting("UserAgent", gUserAgent)
    End Sub

    '**************************************************************
    ' ライセンス
    '**************************************************************

    ''' <summary>
    ''' ini の登録キーが正しければ登録済み。そうでなければ初回起動日から TRIAL_DAYS 日の試用。
    ''' 記録された日付が読めない・未来の日付の場合も期限切れとする。
    ''' </summary>
    Private Sub CheckLicense()
        gRegistKey = Ini.GetProfileString(SETTINGS, "RegKey", "")
        ' A matching key skips the trial registry entirely and unlocks patrol.
        If gRegistKey = Form2.REGIST_KEY Then
            LockFlg = 0
            btnPatrol.BackColor = Color.Chartreuse
            Text = "5chLogChanger　【5ch過去ログ整形名人】Plus"
            Return
        End If
        ' Opens the per-user key, creating it on first use.
        Using regSubKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\5LogCng")
            If regSubKey.GetValue("CreateDate") Is Nothing Then
                ' The first run stamps today's date in invariant "yyyy/MM/dd" form, the same
                ' format the parse below expects.
                regSubKey.SetValue("CreateDate", Date.Today.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture))
            End If
            ' An unparsable value becomes MinValue, which the check below treats as expired.
            If Not Date.TryParseExact(regSubKey.GetValue("CreateDate").ToString(), "yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtCreate) Then
                dtCreate = Date.MinValue
            End If
        End Using
        ' If the stamp is day D, adding 30 days gives D+30, so days D through D+29 are usable and
        ' the lock starts on D+30. A date later than today also locks.
        If dtCreate = Date.MinValue OrElse dtCreate > Date.Today OrElse dtCreate.AddDays(TRIAL_DAYS) <= Date.Today Then
            ' Only the lock flag and the button color change here; the button itself is not
            ' disabled.
            LockFlg = 1
            btnPatrol.BackColor = gEnabledFalseColor
        Else
            LockFlg = 0
        End If
    End Sub

    Private Sub registKey_Click(sender As Object, e As EventArgs) Handles registKey.Click
        ' Shown modally with this form as its owner.
        Form2.ShowDialog(Me)
        ' 次回は新しいフォームで開く
        Form2.Dispose()
    End Sub

    '**************************************************************
    ' テキスト変換（ファイルメニュー）
    '**************************************************************

    Private Sub SetCurrentFile(ByVal filePath As String)
        ' Passing Nothing clears the path, folder and name together, so the next overwrite save
        ' asks for a name.
        strFileFullpath = filePath
        strFolder = If(filePath Is Nothing, Nothing, Path.GetDirectoryName(filePath))
        strFileName = If(filePath Is Nothing, Nothing, Path.GetFileName(filePath))
    End Sub

    Private Sub OpenOToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenOToolStripMenuItem.Click
        Using dlg As New OpenFileDialog With {.Filter = "HTML|*.html;*.htm|すべてのファイル|*.*", .Multiselect = True}
            If dlg.ShowDialog() <> DialogResult.OK Then Return
            OpenHtmlFiles(dlg.FileNames)
        End Using
    End Sub

    ''' <summary>
    ''' 開いたHTMLを変換して表示する。自動保存なら保存先に .txt を書き、それを現在のファイルにする。
    ''' </summary>
    Private Sub OpenHtmlFiles(ByVal files As String())
        ' Auto-save needs a target folder, so the method stops before changing any state.
        If chkAutoSave.Checked AndAlso txtSavePath.Text = "" Then
            MsgBox("保存先が未設定です。保存先を指定して下さい。")
            Return
        End If
        Dim outDir As String = If(chkAutoSave.Checked, txtSavePath.Text, "")
        FormCtl(False)
        tbctl.SelectedTab = tbpg1
        ' The returned task is not awaited, but htmlRead finishes before it returns, so
        ' FormCtl(True) runs after every file is done.
        htmlRead(files, outDir, 1)
        FormCtl(True)
        If outDir = "" Then
            SetCurrentFile(Nothing)
        Else
            ' The current file becomes the .txt of the last selected file, which matches the text
            ' left in txtThread.
            SetCurrentFile(Path.Combine(outDir, Path.GetFileNameWithoutExtension(files.Last()) & ".txt"))
            TreeSettingUpd(strFileFullpath)
        End If
        StsStrip1.Text = files.Length & "件のファイルを変換しました"
    End Sub

    Private Sub SaveLog(ByVal filePath As String)
        File.WriteAllText(filePath, txtThread.Text, System.Text.Encoding.GetEncoding("shift_jis"))
        SetCurrentFile(filePath)
        ' The tree is rebuilt only when the saved path starts with the save folder, using a plain
        ' prefix comparison of full paths.
        If txtSavePath.Text <> "" AndAlso Path.GetFullPath(filePath).StartsWith(Path.GetFullPath(txtSavePath.Text)) Then
            TreeSettingUpd(filePath)
        End If
    End Sub

    Private Sub OverWriteSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OverWriteSToolStripMenuItem.Click
        If String.IsNullOrEmpty(strFileFullpath) Then
            ' With no current file, the save falls through to the Save As dialog.
            SaveAsToolStripMenuItem.PerformClick()
        Else
            SaveLog(strFileFullpath)
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        ' The dialog opens in the save folder and suggests the current file name.
        Using dlg As New SaveFileDialog With {.Filter = "テキスト|*.txt", .DefaultExt = "txt", .InitialDirectory = txtSavePath.Text, .FileName = strFileName}
            If dlg.ShowDialog() = DialogResult.OK Then
                SaveLog(dlg.FileName)
            End If
        End Using
    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseToolStripMenuItem.Click
        If MsgBox(ExitMsg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Close()
        End If
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        txtThread.Text = ""
        SetCurrentFile(Nothing)
    End Sub

    '**************************************************************
    ' キーワード抽出
    '**************************************************************

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim logFiles As String() = {}
        If txtSavePath.Text <> "" AndAlso Directory.Exists(txtSavePath.Text) Then
            ' Keeps log files whose name contains the thread text; an empty thread text matches
            ' every file, because Contains("") is True.
            logFiles = GetFilesMostDeep(txtSavePath.Text, "*.txt").Where(Function(f) Path.GetFileName(f).Contains(txtThreadName.Text)).ToArray()
        End If
        If logFiles.Length = 0 Then
            MsgBox("対象スレッドに一致するログがありません。")
            Return
        End If
        For Each box As TextBox In {txtThreadName, txtSearch}
            ' Each entry is added to its autocomplete history only once.
            If Not box.AutoCompleteCustomSource.Contains(box.Text) Then box.AutoCompleteCustomSource.Add(box.Text)
        Next

        FormCtl(False)
        rtxtWResult.Clear()
        ProgressBar2.Maximum = logFiles.Length
        ProgressBar2.Value = 0
        Dim hitCount As Integer = 0
        For Each logFile As String In logFiles
            Dim enc As String = ""
            Dim selected As String = regularExpSelect(ReadTextAuto(logFile, enc), txtSearch.Text)
            ' Posts are counted as lines that start with digits followed by " 名前："; files with no
            ' such line add nothing to the result.
            Dim posts As Integer = Regex.Matches(selected, "^\d+ 名前：", RegexOptions.Multiline).Count
            If posts > 0 Then
                hitCount += posts
                ' Each block starts with "■" and the file name, followed directly by the selected
                ' text.
                rtxtWResult.AppendText("■" & Path.GetFileName(logFile) & selected & vbCrLf & vbCrLf)
            End If
            ProgressBar2.Value += 1
            ProgressBar2.Refresh()
        Next

        ' キーワードをハイライト色で塗る
        Dim allText As String = rtxtWResult.Text
        ' An empty keyword skips highlighting, because an empty string is found at every position
        ' and the loop would never advance.
        Dim pos As Integer = If(txtSearch.Text = "", -1, allText.IndexOf(txtSearch.Text, StringComparison.Ordinal))
        While pos >= 0
            rtxtWResult.Select(pos, txtSearch.Text.Length)
            rtxtWResult.SelectionColor = gHighlightColor
            ' Searching resumes after the previous match, so matches do not overlap: "aa" in "aaa"
            ' colors only the first two characters.
            pos = allText.IndexOf(txtSearch.Text, pos + txtSearch.Text.Length, StringComparison.Ordinal)
        End While
        ' Collapses the selection to the start so the last match is not left selected.
        rtxtWResult.Select(0, 0)

        StsStrip1.Text = hitCount & "件のレスが一致しました"
        FormCtl(True)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Clears only the thread-name history; Button2 clears the keyword history.
        txtThreadName.AutoCompleteCustomSource.Clear()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        txtSearch.AutoCompleteCustomSource.Clear()
    End Sub

    '**************************************************************
    ' ログフォルダのツリーとメニュー
    '**************************************************************

    ' DrawMode が OwnerDrawText なので、名前（選択中は反転色）をここで描く
    Private Sub treeVwExp_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles treeVwExp.DrawNode
        Dim isSelected As Boolean = (e.State And TreeNodeStates.Selected) <> 0
        If isSelected Then
            e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
        End If
        ' Only the text is drawn here; icons and lines are still drawn by the control.
        TextRenderer.DrawText(e.Graphics, e.Node.Text, treeVwExp.Font, e.Bounds, If(isSelected, SystemColors.HighlightText, treeVwExp.ForeColor), TextFormatFlags.VerticalCenter)
    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip1.Opening
        ' Takes the node under the mouse, because a right-click does not select a node by itself;
        ' clicking empty space opens no menu.
        Dim node As TreeNode = treeVwExp.GetNodeAt(treeVwExp.PointToClient(Cursor.Position))
        If node Is Nothing Then
            e.Cancel = True
            Return
        End If
        ' Selecting the node lets every menu handler read it from SelectedNode.
        treeVwExp.SelectedNode = node
        ' Node keys are full paths, so File.Exists separates log files from folders.
        Dim isLog As Boolean = File.Exists(node.Name)
        開くToolStripMenuItem.Enabled = isLog
        フォルダに移動ToolStripMenuItem.Enabled = isLog
        リネームToolStripMenuItem.Enabled = GetNodeLevel(node) > 0
        削除ToolStripMenuItem.Enabled = GetNodeLevel(node) > 0
    End Sub

    Private Sub 開くToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 開くToolStripMenuItem.Click
        Dim bytes As Byte() = File.ReadAllBytes(treeVwExp.SelectedNode.Name)
        ' Falls back to Shift_JIS when GetCode returns Nothing.
        txtThread.Text = If(GetCode(bytes), System.Text.Encoding.GetEncoding("shift_jis")).GetString(bytes)
        SetCurrentFile(treeVwExp.SelectedNode.Name)
        tbctl.SelectedTab = tbpg1
    End Sub

    Private Sub フォルダ作成ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles フォルダ作成ToolStripMenuItem.Click
        Dim selectedPath As String = treeVwExp.SelectedNode.Name
        ' On a file node, the new folder is created in that file's folder.
        Dim parentPath As String = If(Directory.Exists(selectedPath), selectedPath, Path.GetDirectoryName(selectedPath))
        Dim folderName As String = InputBox("作成するフォルダ名を入力して下さい。", "フォルダ作成")
        ' Cancelling the InputBox returns "", which stops the action.
        If folderName = "" Then Return
        ' The name is sanitized, so "a:b" becomes "a_b". If the folder already exists,
        ' CreateDirectory leaves it as it is.
        Dim newPath As String = Path.Combine(parentPath, GetSafeFileName(folderName))
        Directory.CreateDirectory(newPath)
        TreeSettingUpd(newPath)
    End Sub

    Private Sub フォルダに移動ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles フォルダに移動ToolStripMenuItem.Click
        Dim logPath As String = treeVwExp.SelectedNode.Name
        Using dlg As New FolderBrowserDialog With {.SelectedPath = txtSavePath.Text}
            If dlg.ShowDialog() <> DialogResult.OK Then Return
            ' The file keeps its name, and an existing file at the target makes the move stop
            ' instead of overwriting it.
            Dim newPath As String = Path.Combine(dlg.SelectedPath, Path.GetFileName(logPath))
            If File.Exists(newPath) Then
                MsgBox("移動先に同じ名前のファイルがあります。")
                Return
            End If
            File.Move(logPath, newPath)
            TreeSettingUpd(newPath)
        End Using
    End Sub

    Private Sub リネームToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles リネームToolStripMenuItem.Click
        Dim oldPath As String = treeVwExp.SelectedNode.Name
        Dim newName As String = InputBox("新しい名前を入力して下さい。", "名称変更", Path.GetFileName(oldPath))
        ' An empty or cancelled input, or an unchanged name, does nothing.
        If newName = "" OrElse newName = Path.GetFileName(oldPath) Then Return
        Dim newPath As String = Path.Combine(Path.GetDirectoryName(oldPath), GetSafeFileName(newName))
        ' Both kinds are checked, because a file and a folder cannot share a name in the same
        ' folder.
        If File.Exists(newPath) OrElse Directory.Exists(newPath) Then
            MsgBox("同じ名前のファイルまたはフォルダがあります。")
            Return
        End If
        If Directory.Exists(oldPath) Then
            Directory.Move(oldPath, newPath)
        Else
            File.Move(oldPath, newPath)
        End If
        TreeSettingUpd(newPath)
    End Sub

    Private Sub 削除ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 削除ToolStripMenuItem.Click
        Dim targetPath As String = treeVwExp.SelectedNode.Name
        If MsgBox(DeletionMsg & vbCrLf & targetPath, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Return
        ' A value of 1 sends the item to the recycle bin; any other value deletes it permanently.
        Dim recycle As RecycleOption = If(gMovetoTrashFlg = 1, RecycleOption.SendToRecycleBin, RecycleOption.DeletePermanently)
        If Directory.Exists(targetPath) Then
            ' OnlyErrorDialogs shows no second confirmation, since the user already confirmed
            ' above; errors still show a dialog.
            FileIO.FileSystem.DeleteDirectory(targetPath, UIOption.OnlyErrorDialogs, recycle)
        Else
            FileIO.FileSystem.DeleteFile(targetPath, UIOption.OnlyErrorDialogs, recycle)
        End If
        ' After deletion, the tree tries to reselect the parent folder.
        TreeSettingUpd(Path.GetDirectoryName(targetPath))
    End Sub

End Class
