' This form keeps a patrol list of thread URLs in the dgvwWeb grid and saves it to the JSON file
' at jsonFilePath. LoadDataIntoDataGridView fills the grid from that file. The update, bulk-add
' and delete handlers edit grid rows and then call UpdateJsonFile, which rebuilds the whole list
' from the grid and writes it back, so the grid decides what is saved. Row headers show five-digit
' numbers painted by the RowPostPaint handler, while UpdateRowHeaders blanks the header values so
' only the painted text shows. Other helpers move or delete files, decode text files as UTF-8 or
' Shift_JIS, and pull a fetched-post count out of that text through several fallback patterns.
Partial Public Class frmMain
    Inherits Form

    ' 背景色の設定

    Private Function GetFolderList(selectedPath As String, currentFolderPath As String) As String()
        ' Returns at most one entry: the immediate subdirectory of currentFolderPath whose full
        ' path equals selectedPath exactly, using a case-sensitive ordinal string comparison. If
        ' nothing matches it returns an empty array, and deeper folders are never searched.
        Return System.IO.Directory.GetDirectories(currentFolderPath) _
            .Where(Function(dir) New System.IO.DirectoryInfo(dir).FullName = selectedPath) _
            .ToArray()
    End Function

    ' Nodeの階層をInt32で返す
    Private Function GetNodeLevel(ByVal node As System.Windows.Forms.TreeNode) As Int32
        ' Depth is the number of ancestors: a root node gives 0, its child 1 and a grandchild 2,
        ' found by walking Parent until it is Nothing.
        Dim level As Int32 = 0

        ' 1回ループするごとにカウントアップ。
        While node.Parent IsNot Nothing
            ' 親がある場合、カウントをアップ
            level += 1
            ' 親Nodeのchekcへ
            node = node.Parent
        End While

        Return level
    End Function

    ''' <summary>
    ''' If targetFileName already exists directly in targetDirectory, that file is deleted and
    ''' replaced in place. Otherwise the first same-named file found anywhere below is deleted and
    ''' the source moves into that subfolder instead. With no match at all the file lands directly
    ''' in targetDirectory. Example: "a.txt" absent at the top but present in sub\x ends up as
    ''' sub\x\a.txt.
    ''' </summary>
    Private Sub MoveFileToSavePath(sourceFile As String, targetDirectory As String, targetFileName As String)
        Dim targetFile As String = System.IO.Path.Combine(targetDirectory, targetFileName)

        If System.IO.File.Exists(targetFile) Then
            System.IO.File.Delete(targetFile)
        Else
            ' Only the first match in enumeration order is used; later same-named files in other
            ' subfolders are left untouched.
            For Each directory In System.IO.Directory.GetDirectories(targetDirectory, "*", System.IO.SearchOption.AllDirectories)
                Dim file As String = System.IO.Path.Combine(directory, targetFileName)
                If System.IO.File.Exists(file) Then
                    System.IO.File.Delete(file)
                    targetFile = file
                    Exit For
                End If
            Next
        End If

        ' File.Move throws if the destination still exists or the source is missing; the deletes
        ' above clear the first case.
        System.IO.File.Move(sourceFile, targetFile)
    End Sub

    ''' <summary>
    ''' Empties folderPath recursively but keeps the folder itself. A file or subfolder that fails
    ''' to delete is skipped without any error, so the folder can end up only partly cleared.
    ''' </summary>
    Private Sub DeleteAllContentsInFolder(folderPath As String)
        ' フォルダ内のすべてのファイルを削除
        For Each filePath As String In System.IO.Directory.GetFiles(folderPath)
            Try
                System.IO.File.Delete(filePath)
            Catch ex As Exception
            End Try
        Next

        ' フォルダ内のすべてのサブフォルダを削除
        For Each subfolderPath As String In System.IO.Directory.GetDirectories(folderPath)
            Try
                ' Contents are removed first because Directory.Delete without the recursive flag
                ' only deletes an empty folder. If anything inside survived, this Delete throws
                ' and the subfolder remains.
                DeleteAllContentsInFolder(subfolderPath)
                System.IO.Directory.Delete(subfolderPath)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the JSON file; a missing file gives an empty grid instead of an
    ''' error. The cell names used below must match the grid's column names.
    ''' </summary>
    Private Sub LoadDataIntoDataGridView()
        ' JSONファイルからデータを読み込む
        Dim bbsInfoList As List(Of clsJson.bbsInfo)
        ' jsonFilePath is the same form-level field that UpdateJsonFile writes to, so loading and
        ' saving always use one file.
        If System.IO.File.Exists(jsonFilePath) Then
            bbsInfoList = clsJson.bbsInfo.ReadJson(jsonFilePath)
        Else
            bbsInfoList = New List(Of clsJson.bbsInfo)
        End If

        ' DataGridViewの既存の行をクリア
        dgvwWeb.Rows.Clear()

        ' bbsInfoListのデータをDataGridViewに追加
        For Each bbsInfo In bbsInfoList
            Dim rowIndex As Integer = dgvwWeb.Rows.Add()
            Dim row As DataGridViewRow = dgvwWeb.Rows(rowIndex)
            dgvwWeb.RowHeadersWidth = 80
            row.Cells("webUrl").Value = bbsInfo.webUrl
            row.Cells("bbsName").Value = bbsInfo.bbsName
            row.Cells("fileName").Value = bbsInfo.fileName
            row.Cells("numberOfPosts").Value = bbsInfo.numberOfPosts
            row.Cells("numberOfPostsAdd").Value = bbsInfo.numberOfPostsAdd
            row.Cells("status").Value = bbsInfo.status
        Next

        ' 行ヘッダーのカスタマイズ
        UpdateRowHeaders()
    End Sub

    ' 行ヘッダーにカスタマイズした内容を描画する
    Private Sub dgvwWeb_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles dgvwWeb.RowPostPaint
        ' The header text is the 1-based row position padded to five digits: RowIndex 0 shows
        ' "00001" and RowIndex 41 shows "00042". The 99999-row cap in btnJsonUpd_Click keeps
        ' numbers within this width.
        Dim displayedRowIndex As Integer = e.RowIndex + 1
        Dim displayText As String = displayedRowIndex.ToString("D5")

        ' 行ヘッダーの矩形領域を取得
        Dim rowHeaderRectangle As Rectangle = New Rectangle(e.RowBounds.Left, e.RowBounds.Top, dgvwWeb.RowHeadersWidth, e.RowBounds.Height)

        ' 行ヘッダーの背景を塗りつぶす
        Using backBrush As SolidBrush = New SolidBrush(dgvwWeb.RowHeadersDefaultCellStyle.BackColor)
            ' Filling the header area first covers whatever the default painting left there, so
            ' only the custom number is visible.
            e.Graphics.FillRectangle(backBrush, rowHeaderRectangle)
        End Using

        ' 行ヘッダーの上側と下側に線を描く
        If e.RowIndex = 0 Then
            ' Only the first row draws a top border; every other row's top edge is already covered
            ' by the bottom line of the row above.
            Using topGridBorder As Pen = New Pen(dgvwWeb.GridColor)
                e.Graphics.DrawLine(topGridBorder, rowHeaderRectangle.Left, rowHeaderRectangle.Top, rowHeaderRectangle.Right, rowHeaderRectangle.Top)
            End Using
        End If

        Using bottomGridBorder As Pen = New Pen(dgvwWeb.GridColor)
            ' Bottom - 1 keeps the line inside the rectangle, because Bottom is the first pixel
            ' below it.
            e.Graphics.DrawLine(bottomGridBorder, rowHeaderRectangle.Left, rowHeaderRectangle.Bottom - 1, rowHeaderRectangle.Right, rowHeaderRectangle.Bottom - 1)
        End Using

        ' 行番号の描画
        Dim foreColor As Color = dgvwWeb.RowHeadersDefaultCellStyle.ForeColor
        ' An unset style color falls back to the system text color, so the number is never drawn
        ' with an empty color.
        If foreColor = Color.Empty Then foreColor = SystemColors.ControlText

        ' A new bold font is created and disposed on each row paint.
        Using font As Font = New Font("Segoe UI", 9, FontStyle.Bold, GraphicsUnit.Point)
            ' テキストの描画
            TextRenderer.DrawText(e.Graphics, displayText, font, rowHeaderRectangle, foreColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.NoPadding)
        End Using
    End Sub

    ''' <summary>
    ''' Clears each header cell's value so default header text does not overlap the numbers painted
    ''' in dgvwWeb_RowPostPaint. The width of 80 leaves room for five bold digits.
    ''' </summary>
    Private Sub UpdateRowHeaders()
        dgvwWeb.RowHeadersWidth = 80
        For i As Integer = 0 To dgvwWeb.Rows.Count - 1
            Dim row As DataGridViewRow = dgvwWeb.Rows(i)
            Dim headerCell As DataGridViewRowHeaderCell = row.HeaderCell
            headerCell.Value = ""
        Next
    End Sub

    Private Sub btnBottom_Click(sender As Object, e As EventArgs) Handles btnBottom.Click
        ' Putting the caret at TextLength and scrolling to it shows the end of the result text;
        ' btnTop_Click does the same with position 0.
        rtxtWResult.SelectionStart = rtxtWResult.TextLength
        rtxtWResult.ScrollToCaret()
    End Sub

    Private Sub btnTop_Click(sender As Object, e As EventArgs) Handles btnTop.Click
        rtxtWResult.SelectionStart = 0
        rtxtWResult.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Copies the single selected row into the edit boxes and sets the delete button state. With
    ''' zero or several rows selected, only the delete button is disabled and the text boxes keep
    ''' their previous contents.
    ''' </summary>
    Private Sub dgvwWeb_SelectionChanged(sender As Object, e As EventArgs) Handles dgvwWeb.SelectionChanged
        If dgvwWeb.SelectedRows.Count = 1 Then
            Dim selectedRow As DataGridViewRow = dgvwWeb.SelectedRows(0)
            dgvwWeb.DefaultCellStyle.SelectionBackColor = Color.Blue
            ' web URL、板名、スレファイル名を右側に表示する
            txtWebUrl.Text = If(selectedRow.Cells("webUrl").Value?.ToString(), "")
            txtBbsName.Text = If(selectedRow.Cells("bbsName").Value?.ToString(), "")
            txtFileName.Text = If(selectedRow.Cells("fileName").Value?.ToString(), "")

            ' 板名は変更しないので、常にBackColorを固定する
            txtBbsName.BackColor = gEnabledFalseColor

            ' URLを取得
            Dim webUrl As String = txtWebUrl.Text
            ' A row that already has a URL locks the URL box so the key of an existing entry is
            ' not retyped. An empty URL, such as on the new-row placeholder, unlocks it for input.
            If webUrl <> "" Then
                txtWebUrl.Enabled = False
                txtWebUrl.BackColor = gEnabledFalseColor
            Else
                txtWebUrl.Enabled = True
                txtWebUrl.BackColor = gOldBackColor
            End If

            ' 選択された行が最下部に存在するかどうかを確認する
            Dim isNewRowSelected As Boolean = selectedRow.IsNewRow

            ' ボタンの色と有効/無効状態を変更する
            If Not isNewRowSelected Then
                ' The grid's new-row placeholder holds no saved data, so the delete button is
                ' enabled only for real rows.
                btnJsonDel.Enabled = True
                btnJsonDel.BackColor = Color.Gold
            Else
                btnJsonDel.Enabled = False
                btnJsonDel.BackColor = gEnabledFalseColor
            End If
        Else
            btnJsonDel.Enabled = False
            btnJsonDel.BackColor = gEnabledFalseColor
        End If
    End Sub
    ''' <summary>
    ''' Adds or updates an entry. The URL is normalized unless it equals the selected row's stored
    ''' URL, then matched case-insensitively against every row. A match has its name, file name,
    ''' counts and status overwritten; otherwise a new row is appended and selected. In both cases
    ''' the JSON file is rewritten. Counts and status come from the selected row, not the matched
    ''' one.
    ''' </summary>
    Private Sub btnJsonUpd_Click(sender As Object, e As EventArgs) Handles btnJsonUpd.Click
        ' 現在DataGridViewで選択されている行を取得する
        Dim selectedIndex As Integer = -1
        If dgvwWeb.SelectedRows.Count > 0 Then
            ' The selection is captured before FormCtl(False) runs, so it reflects what the user
            ' had selected when clicking.
            selectedIndex = dgvwWeb.SelectedRows(0).Index
        End If

        FormCtl(False)

        Dim inputThreadUrl As String = txtWebUrl.Text.Trim
        Dim inputBBsName As String = txtBbsName.Text.Trim
        ' Only the base name is kept: "thread.txt" or "dir\thread.txt" both become "thread".
        Dim inputOutputFile As String = System.IO.Path.GetFileNameWithoutExtension(txtFileName.Text.Trim)

        '既存行があればstatus/numberOfPosts/numberOfPostsAddを保持
        Dim inputStatus As String = ""
        Dim inputNumberOfPosts As Integer = 0
        Dim inputNumberOfPostsAdd As Integer = 0
        ' With no selection, the counts stay 0 and the status stays empty, so a new entry starts
        ' with zeroed counters.
        If selectedIndex >= 0 Then
            Dim selectedRow As DataGridViewRow = dgvwWeb.Rows(selectedIndex)
            If selectedRow.Cells("status").Value IsNot Nothing Then
                inputStatus = selectedRow.Cells("status").Value.ToString()
            End If
            ' When parsing fails, TryParse itself resets inputNumberOfPosts to 0, so bad cell text
            ' saves as 0.
            If selectedRow.Cells("numberOfPosts").Value IsNot Nothing AndAlso Integer.TryParse(selectedRow.Cells("numberOfPosts").Value.ToString(), inputNumberOfPosts) Then
                inputNumberOfPosts = Convert.ToInt32(selectedRow.Cells("numberOfPosts").Value)
            End If
            If selectedRow.Cells("numberOfPostsAdd").Value IsNot Nothing AndAlso Integer.TryParse(selectedRow.Cells("numberOfPostsAdd").Value.ToString(), inputNumberOfPostsAdd) Then
                inputNumberOfPostsAdd = Convert.ToInt32(selectedRow.Cells("numberOfPostsAdd").Value)
            End If
        End If

        ' スレURLの正規化（選択行に登録済みのURLはそのまま使う）
        If selectedIndex < 0 OrElse Not inputThreadUrl.Equals(CStr(dgvwWeb.Rows(selectedIndex).Cells("webUrl").Value), StringComparison.OrdinalIgnoreCase) Then inputThreadUrl = NormalizeThreadUrl(inputThreadUrl)

        ' URLの形式が正しいかどうかを検証する
        Dim uriResult As Uri = Nothing
        ' Absolute-URI validation rejects text such as "abc". The box is then highlighted orange
        ' and the form re-enabled before returning, so the user can correct the input.
        If Not Uri.TryCreate(inputThreadUrl, UriKind.Absolute, uriResult) Then
            ' メッセージ表示
            MessageBox.Show("正しいスレURLを入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtWebUrl.Focus()
            txtWebUrl.BackColor = Color.Orange

            FormCtl(True)
            Exit Sub
        End If

        ' すでに存在するWebURLであるかを確認する
        Dim urlExists As Boolean = False
        ' Rows also yields the new-row placeholder; its webUrl is Nothing and the null check skips
        ' it.
        For Each row As DataGridViewRow In dgvwWeb.Rows
            If row.Cells("webUrl").Value IsNot Nothing AndAlso row.Cells("webUrl").Value.ToString().Equals(inputThreadUrl, StringComparison.OrdinalIgnoreCase) Then
                ' すでに存在するWebURLの場合、他の内容を更新する
                row.Cells("bbsName").Value = inputBBsName
                row.Cells("fileName").Value = inputOutputFile
                row.Cells("numberOfPosts").Value = inputNumberOfPosts
                row.Cells("numberOfPostsAdd").Value = inputNumberOfPostsAdd
                row.Cells("status").Value = inputStatus
                urlExists = True
                Exit For
            End If
        Next

        ' すでに存在するWebURLでない場合、新しい行を追加する
        If Not urlExists Then
            ' 最大行数に達しているかを確認する
            If dgvwWeb.Rows.Count >= 99999 Then
                ' This cap keeps row numbers within the five digits painted in the row headers.
                MessageBox.Show("行数が99999に達しているため、これ以上新規追加できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                FormCtl(True)
                Exit Sub
            End If
            ' Rows.Add inserts above the new-row placeholder, so newRowIndex points at the added
            ' data row.
            Dim newRowIndex As Integer = dgvwWeb.Rows.Add()
            dgvwWeb.Rows(newRowIndex).Cells("webUrl").Value = inputThreadUrl
            dgvwWeb.Rows(newRowIndex).Cells("bbsName").Value = inputBBsName
            dgvwWeb.Rows(newRowIndex).Cells("fileName").Value = inputOutputFile
            dgvwWeb.Rows(newRowIndex).Cells("numberOfPosts").Value = inputNumberOfPosts
            dgvwWeb.Rows(newRowIndex).Cells("numberOfPostsAdd").Value = inputNumberOfPostsAdd
            dgvwWeb.Rows(newRowIndex).Cells("status").Value = inputStatus
            UpdateRowHeaders()

            ' 新規追加行を選択
            dgvwWeb.ClearSelection()
            dgvwWeb.Rows(newRowIndex).Selected = True
        End If

        FormCtl(True)

        'JSONファイルを更新する
        UpdateJsonFile()

    End Sub

    ' NormalizeThreadUrl: 入力URLを5ch形式へ整形するユーティリティ
    '  - クエリ(?)・フラグメント(#)と末尾の / を除去
    '  - ttp の誤記補正 / // 始まりを https: に
    '  - itest.5ch.net/... を、板名末尾 .5ch.net 付与の正しいURLへ
    Private Function NormalizeThreadUrl(ByVal inputUrl As String) As String
        ' Nothing becomes "" so every step below works on a string. Tracing an empty input through
        ' the steps gives "/".
        Dim urlText As String = If(inputUrl, "").Trim()
        ' 小さな補正: ttp -> http, // -> https:
        If urlText.StartsWith("ttp", StringComparison.OrdinalIgnoreCase) Then
            urlText = "h" & urlText
        ElseIf urlText.StartsWith("//") Then
            urlText = "https:" & urlText
        End If

        ' クエリ・フラグメントを除去
        urlText = System.Text.RegularExpressions.Regex.Replace(urlText, "[#?].*$", "")

        ' 末尾の / を除去
        urlText = System.Text.RegularExpressions.Regex.Replace(urlText, "/+$", "")

        ' itestパターン
        Dim itestPattern As String = "^https?://itest\.5ch\.net/([^/]+)/test/read\.cgi/([^/]+)/(\d+)(/l(?:-|\d+|50|100))?$"
        Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(urlText, itestPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        If match.Success Then
            Dim bbs As String = match.Groups(1).Value
            Dim board As String = match.Groups(2).Value
            Dim num As String = match.Groups(3).Value
            Dim lPart As String = match.Groups(4).Value

            Dim fixedHost As String = bbs & ".5ch.net"
            Dim fixedUrl As String = $"https://{fixedHost}/test/read.cgi/{board}/{num}"
            ' An "/l" suffix is kept as it is, with no trailing slash. Without one, "/?v=pc" is
            ' appended, which adds a query back after the stripping above.
            If lPart IsNot Nothing AndAlso lPart.Length > 0 Then
                fixedUrl &= lPart
                Return fixedUrl
            Else
                fixedUrl &= "/?v=pc"
                Return fixedUrl
            End If
        End If
        ' 通常ホストのスレURL: パターンマッチ＆正規化
        Dim pat As String = "^https?://[^/]+/test/read\.cgi/[^/]+/\d+(/l(?:-|\d+|50|100))?$"
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(urlText, pat, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If m.Success Then
            Dim lPart As String = m.Groups(1).Value
            ' /l~ がある場合はそのまま
            If lPart IsNot Nothing AndAlso lPart.Length > 0 Then
                Return urlText
            Else
                Return urlText & "/"
            End If
        End If

        ' 末尾に / を付与
        If Not urlText.EndsWith("/") Then
            ' Any other URL, for example a board top page, only gets a trailing slash.
            urlText &= "/"
        End If

        Return urlText

    End Function

    ''' <summary>
    ''' Bulk add. Each non-empty line of txtWebUrls is cleaned by the rules below rather than by
    ''' NormalizeThreadUrl. Lines that are not absolute URIs or that already exist are skipped; the
    ''' rest are appended as rows with only the URL set. UpdateJsonFile runs after each added URL,
    ''' so the file is rewritten once per new row.
    ''' </summary>
    Private Sub btnJsonAllin_Click(sender As Object, e As EventArgs) Handles btnJsonAllin.Click
        ' Lines are split only on Environment.NewLine. RemoveEmptyEntries drops blank lines, but
        ' lines holding only spaces remain and are trimmed later.
        Dim webUrls As String() = txtWebUrls.Text.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

        FormCtl(False)

        For Each webUrl As String In webUrls
            Dim processedWebUrl As String = webUrl.Trim()

            ' webUrlがURL形式であることを前提として処理を行う

            ' ttpからhttpに置き換える
            If processedWebUrl.StartsWith("ttp") Then
                ' Unlike NormalizeThreadUrl, this StartsWith is case-sensitive, so "TTP..." is not
                ' corrected.
                processedWebUrl = "h" & processedWebUrl
            ElseIf processedWebUrl.StartsWith("//") Then
                processedWebUrl = "https:" & processedWebUrl
            End If

            ' 文字列を正規表現を使用して置換する
            processedWebUrl = System.Text.RegularExpressions.Regex.Replace(processedWebUrl, "/l\d+|(\?.*)$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' 文字列の末尾が"/"でない場合、"/"を追加する
            If Not processedWebUrl.EndsWith("/") Then
                processedWebUrl = processedWebUrl & "/"
            End If

            ' URLの形式が正しいかどうかを検証する
            Dim uriResult As Uri = Nothing
            ' Invalid lines are skipped silently; the completion message does not report how many
            ' were skipped.
            If Not Uri.TryCreate(processedWebUrl, UriKind.Absolute, uriResult) Then
                Continue For
            End If

            ' すでに存在するWebURLであるかを確認する
            Dim urlExists As Boolean = False
            ' The duplicate check also sees rows added earlier in this loop, so a URL repeated in
            ' the input is added once.
            For Each row As DataGridViewRow In dgvwWeb.Rows
                If row.Cells("webUrl").Value IsNot Nothing AndAlso row.Cells("webUrl").Value.ToString().Equals(processedWebUrl, StringComparison.OrdinalIgnoreCase) Then
                    urlExists = True
                    Exit For
                End If
            Next

            ' すでに存在するWebURLでない場合、新しい行を追加する
            If Not urlExists Then
                Dim newRowIndex As Integer = dgvwWeb.Rows.Add()
                dgvwWeb.Rows(newRowIndex).Cells("webUrl").Value = processedWebUrl
                UpdateRowHeaders()
                'JSONファイルを更新する
                UpdateJsonFile()
            End If
        Next

        ' The form is re-enabled, the box cleared and the message shown even when every line was
        ' skipped.
        FormCtl(True)
        'テキストボックスをクリア
        txtWebUrls.Text = ""

        MessageBox.Show("処理が完了しました。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Deletes the first selected row, rewrites the JSON file, then selects the row above it, or
    ''' the new first row when the top row was removed.
    ''' </summary>
    Private Sub btnJsonDel_Click(sender As Object, e As EventArgs) Handles btnJsonDel.Click
        ' DataGridView に1件以上データがあるか、選択された行が存在するかを確認する
        If dgvwWeb.Rows.Count > 1 AndAlso dgvwWeb.SelectedRows.Count <> 0 Then
            ' 選択された行のインデックスを取得する
            If dgvwWeb.SelectedRows.Count > 0 Then
                Dim selectedIndex As Integer = dgvwWeb.SelectedRows(0).Index

                ' 選択された行の bbsName を取得する
                Dim bbsName As String = dgvwWeb.Rows(selectedIndex).Cells("bbsName").Value?.ToString()

                ' Paired with the FormCtl(True) call below, which runs whenever the outer
                ' condition held.
                FormCtl(False)

                ' 選択された行を削除する
                dgvwWeb.Rows.RemoveAt(selectedIndex)

                ' 行ヘッダーを更新する
                UpdateRowHeaders()

                ' JSON ファイルを更新する
                UpdateJsonFile()

                ' 新しい選択行を設定する
                If selectedIndex > 0 Then
                    ' Example: removing row 3 selects row 2. Removing row 0 selects whatever row
                    ' is now at index 0, which can be the new-row placeholder.
                    dgvwWeb.Rows(selectedIndex - 1).Selected = True
                ElseIf dgvwWeb.Rows.Count > 0 Then
                    dgvwWeb.Rows(0).Selected = True
                End If
            End If

            FormCtl(True)
        End If
    End Sub

    ''' <summary>
    ''' Regenerates the whole JSON file from the grid on every call, in grid order and without the
    ''' new-row placeholder. Blank cells become empty strings, and empty or unparsable counts become
    ''' 0; a cell holding "abc" saves as 0.
    ''' </summary>
    Private Sub UpdateJsonFile()
        ' DataGridViewの内容を基に新しいbbsInfoListを作成する
        Dim bbsInfoList As New List(Of clsJson.bbsInfo)
        For Each row As DataGridViewRow In dgvwWeb.Rows
            If Not row.IsNewRow Then
                Dim webUrl As String = If(row.Cells("webUrl").Value?.ToString(), String.Empty)
                Dim bbsName As String = If(row.Cells("bbsName").Value?.ToString(), String.Empty)
                Dim fileName As String = If(row.Cells("fileName").Value?.ToString(), String.Empty)
                Dim numberOfPostsStr As String = If(row.Cells("numberOfPosts").Value?.ToString(), "0")
                Dim numberOfPostsAddStr As String = If(row.Cells("numberOfPostsAdd").Value?.ToString(), "0")
                Dim status As String = If(row.Cells("status").Value?.ToString(), "")

                ' 文字列を整数に変換する
                Dim numberOfPostsValue As Integer
                If Not Integer.TryParse(numberOfPostsStr, numberOfPostsValue) Then
                    numberOfPostsValue = 0
                End If
                Dim numberOfPostsAddValue As Integer
                If Not Integer.TryParse(numberOfPostsAddStr, numberOfPostsAddValue) Then
                    numberOfPostsAddValue = 0
                End If

                Dim newBbsInfo As New clsJson.bbsInfo With {
                    .webUrl = webUrl,
                    .bbsName = bbsName,
                    .fileName = fileName,
                    .numberOfPosts = numberOfPostsValue,
                    .numberOfPostsAdd = numberOfPostsAddValue,
                    .status = status
                }
                bbsInfoList.Add(newBbsInfo)
            End If
        Next

        ' 新しいbbsInfoListを使用してJSONファイルに書き込む
        clsJson.JsonFileManager.WriteJson(jsonFilePath, bbsInfoList)

    End Sub

    ''' <summary>
    ''' Searches text normalized with NFKC, so full-width digits and colons become ASCII. It tries
    ''' "取得件数:N" anywhere, then the "最大レス番:M ... 取得件数:N" pair within 80 characters, then the first
    ''' "N件" in the last 4000 characters. Only a positive count returns True; reason explains each
    ''' failure.
    ''' </summary>
    Private Function TryExtractRecCount(ByVal allLines() As String, ByRef recCnt As Integer, ByRef reason As String) As Boolean
        recCnt = 0
        reason = ""
        If allLines Is Nothing OrElse allLines.Length = 0 Then
            reason = "allLinesが空"
            Return False
        End If
        ' フルテキスト化（全角数字は半角にする）
        Dim textAll As String = String.Join(vbLf, allLines).Normalize(System.Text.NormalizationForm.FormKC)
        ' 旧フォーマット: 取得件数：123
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(textAll, "取得件数\s*[：:]\s*(\d+)", System.Text.RegularExpressions.RegexOptions.Singleline)
        If m.Success Then
            ' A count of zero, such as "取得件数：0", returns False with the conversion-failure reason
            ' and recCnt 0.
            If Integer.TryParse(m.Groups(1).Value, recCnt) AndAlso recCnt > 0 Then
                Return True
            Else
                reason = "取得件数は見つかったが数値変換失敗"
                Return False
            End If
        End If
        ' 新フォーマット: 最大レス番：４８１　取得件数：５０　取得年月日：...
        Dim m2 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(textAll, "最大レス番\s*[：:]\s*(\d+).{0,80}?取得件数\s*[：:]\s*(\d+)", System.Text.RegularExpressions.RegexOptions.Singleline)
        If m2.Success Then
            If Integer.TryParse(m2.Groups(2).Value, recCnt) AndAlso recCnt > 0 Then
                Return True
            Else
                reason = "最大レス番/取得件数は見つかったが数値変換失敗"
                Return False
            End If
        End If
        ' 末尾4000文字内の「N件」で代用する
        Dim tailCountMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(textAll.Length > 4000, textAll.Substring(textAll.Length - 4000), textAll), "(\d+)\s*件", System.Text.RegularExpressions.RegexOptions.Singleline)
        ' Example: a tail containing "50件 取得年月日" yields 50, and reason is still set even though
        ' the result is True. A zero or missing N falls through to the reasons below.
        If tailCountMatch.Success Then
            If Integer.TryParse(tailCountMatch.Groups(1).Value, recCnt) AndAlso recCnt > 0 Then
                '一応TrueはTrueとしておく
                reason = "取得件数が無く末尾のN件で代用"
                Return True
            End If
        End If
        ' The reason tells apart text that has the max-post label but no usable count from text
        ' that has neither label.
        If textAll.Contains("最大レス番") Then
            reason = "最大レス番はあるが取得件数が無い/取れない"
        Else
            reason = "最大レス番/取得件数ともに見つからない"
        End If
        Return False
    End Function

    ' 共通: ファイルを自動デコードしテキスト取得、エンコード推定情報も detectedEnc にセット
    Private Function ReadTextAuto(ByVal path As String, ByRef detectedEnc As String) As String
        detectedEnc = ""
        ' The whole file is read into memory, and a missing path throws here.
        Dim rawBin() As Byte = IO.File.ReadAllBytes(path)
        ' BOM検出
        If rawBin.Length >= 3 AndAlso rawBin(0) = &HEF AndAlso rawBin(1) = &HBB AndAlso rawBin(2) = &HBF Then
            ' A UTF-8 byte-order mark skips the guessing. GetString keeps the mark as U+FEFF at
            ' the start of the returned text.
            detectedEnc = "utf-8(bom)"
            Return System.Text.Encoding.UTF8.GetString(rawBin)
        End If
        Dim text As String = ""
        Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
        Try
            ' Encoding.UTF8 replaces invalid bytes with U+FFFD instead of throwing, so text is
            ' normally set.
            text = enc.GetString(rawBin)
        Catch ex As Exception
        End Try
        ' shift_jisでも一応デコードを試す
        Dim sjis As String = System.Text.Encoding.GetEncoding("shift_jis").GetString(rawBin)
        ' ヒューリスティック判定(必要なキーワードを含むほうを採用)
        Dim keywords() As String = {"取得件数", "最大レス番", "名前：", "Name：", "投稿日", "取得年月日"}
        ' Each keyword found in a decoding adds one vote, and the decoding with more votes wins.
        ' UTF-8 text containing 取得件数 and 名前： scores 2, while its Shift_JIS misreading usually
        ' scores 0.
        Dim utf8KeyCount As Int32 = 0
        Dim sjisKeyCount As Int32 = 0
        For Each key In keywords
            If Not String.IsNullOrEmpty(text) AndAlso text.Contains(key) Then utf8KeyCount += 1
            If Not String.IsNullOrEmpty(sjis) AndAlso sjis.Contains(key) Then sjisKeyCount += 1
        Next
        If utf8KeyCount > sjisKeyCount Then
            detectedEnc = "utf-8"
            Return text
        ElseIf sjisKeyCount > utf8KeyCount Then
            detectedEnc = "shift_jis"
            Return sjis
        Else
            ' 置換文字(U+FFFD)の少ないほうを採用
            Dim utf8BadCount As Integer = If(text IsNot Nothing, text.Count(Function(c) c = ChrW(65533)), Integer.MaxValue)
            Dim sjisBadCount As Integer = If(sjis IsNot Nothing, sjis.Count(Function(c) c = ChrW(65533)), Integer.MaxValue)
            ' On a tie, the decoding with fewer replacement characters wins. Equal counts, such as
            ' a pure ASCII file where both are 0, choose Shift_JIS.
            If utf8BadCount < sjisBadCount Then
                detectedEnc = "utf-8(heuristic)"
                Return text
            Else
                detectedEnc = "shift_jis(heuristic)"
                Return sjis
            End If
        End If
    End Function

    ' 解析失敗時のデバッグ用に、件数の近傍スニペットを抜粋する
    Private Function BuildRecCntDebugSnippet(ByVal textAll As String) As String
        ' Returns a one-line excerpt for logs. It takes up to 220 characters starting 40 before
        ' "取得件数", else the same window around "取得", else the last 200 characters. CR and LF become
        ' spaces so the snippet stays on one line.
        Try
            If String.IsNullOrEmpty(textAll) Then
                Return "[dbg:empty]"
            End If

            ' 取得件数の位置を探す
            Dim idx As Integer = textAll.IndexOf("取得件数", StringComparison.Ordinal)
            If idx < 0 Then
                ' 取得件数が無い場合、代替として "取得" の近傍
                Dim idx2 As Integer = textAll.IndexOf("取得", StringComparison.Ordinal)
                If idx2 < 0 Then

                    ' どちらも無い場合は末尾200文字
                    Dim tail2 As String = If(textAll.Length > 200, textAll.Substring(textAll.Length - 200), textAll)
                    tail2 = tail2.Replace(vbCr, " ").Replace(vbLf, " ")
                    Return $"[dbg:no-key tail='{tail2}']"
                End If

                Dim st2 As Integer = Math.Max(0, idx2 - 40)
                ' Max and Min keep the window inside the string: with 100 characters and idx2 at
                ' 90, the segment covers characters 50 through 99.
                Dim len2 As Integer = Math.Min(220, textAll.Length - st2)
                Dim seg2 As String = textAll.Substring(st2, len2)
                seg2 = seg2.Replace(vbCr, " ").Replace(vbLf, " ")
                Return $"[dbg:near-取得 '{seg2}']"

            End If

            ' 取得件数の前後を抽出
            Dim start As Integer = Math.Max(0, idx - 40)
            Dim length As Integer = Math.Min(220, textAll.Length - start)
            Dim seg As String = textAll.Substring(start, length)
            seg = seg.Replace(vbCr, " ").Replace(vbLf, " ")
            Return $"[dbg:near-取得件数 '{seg}']"

        Catch ex As Exception
            ' Any exception becomes the "[dbg:error]" marker, so building a log line never throws.
            Return "[dbg:error]"
        End Try

    End Function

    ''' <summary>
    ''' Empties tempPath without removing it, and a missing folder is ignored. Attributes are reset
    ''' to Normal first because File.Delete fails on read-only files. Each file or subfolder that
    ''' fails to delete is skipped.
    ''' </summary>
    Private Sub ClearTempFolder(tempPath As String)
        If IO.Directory.Exists(tempPath) Then
            For Each fpath In IO.Directory.GetFiles(tempPath)
                Try
                    IO.File.SetAttributes(fpath, IO.FileAttributes.Normal)
                    IO.File.Delete(fpath)
                Catch
                End Try
            Next
            For Each dpath In IO.Directory.GetDirectories(tempPath)
                Try
                    IO.Directory.Delete(dpath, True)
                Catch
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns a positive count as Long, with reason naming the source or the failure. A trailing
    ''' "0件 取得年月日" header fails at once. Otherwise the order is: the max-post/count pair, then
    ''' "取得件数:N" anywhere, then the highest number among post lines of the form "N 名前：".
    ''' </summary>
    Private Function TryExtractRecCnt(ByVal allLines() As String, ByRef recCnt As Long, ByRef reason As String) As Boolean
        recCnt = 0
        reason = ""
        If allLines Is Nothing OrElse allLines.Length = 0 Then
            reason = "空ファイル"
            Return False
        End If

        ' 末尾の最後の非空行が「0件 取得年月日」ヘッダーなら、本文抽出0件として失敗扱いにする
        For lineIndex As Integer = allLines.Length - 1 To 0 Step -1
            Dim ln As String = If(allLines(lineIndex), "").Trim()
            If ln = "" Then Continue For
            If System.Text.RegularExpressions.Regex.IsMatch(ln, "^\s*0\s*件\s+取得年月日", System.Text.RegularExpressions.RegexOptions.None) Then
                reason = "本文抽出0件（巡回HTMLがスレ本文ではない/変換失敗の可能性）"
                Return False
            Else
                ' それ以外はループを抜ける
                Exit For
            End If
        Next


        Dim textAll As String = String.Join(vbLf, allLines)
        Dim countSource As String = "none"

        ' 1. 全角/半角コロン・スペース違い両応 "最大レス番：1113　取得件数：50"
        Dim m As System.Text.RegularExpressions.Match =
            System.Text.RegularExpressions.Regex.Match(textAll, "最大レス番\s*[：:]\s*(\d+)\s*(?:[、,]\s*|\s+)\s*取得件数\s*[：:]\s*(\d+)", System.Text.RegularExpressions.RegexOptions.Multiline)
        If m.Success Then
            Dim val As Long = 0
            If Long.TryParse(m.Groups(2).Value, val) AndAlso val > 0 Then
                recCnt = val
                reason = "最大レス番/取得件数ペア"
                Return True
            End If
        End If

        ' 2. 全テキストから "取得件数：30" を探す
        Dim m2 As System.Text.RegularExpressions.Match =
            System.Text.RegularExpressions.Regex.Match(textAll, "取得件数\s*[：:]\s*(\d+)", System.Text.RegularExpressions.RegexOptions.Multiline)
        ' Catches a count without the pair, for example "取得件数: 30" gives 30.
        if m2.Success Then
            Dim val As Long = 0
            if Long.TryParse(m2.Groups(1).Value, val) AndAlso val > 0 Then
                recCnt = val
                reason = "取得件数(全文)"
                Return True
            End If
        End If

        ' 3. レス行から最大レス番採用
        ' レス行: 行頭(任意ハイフン+スペース)の後、1〜6桁の数字＋空白＋`名前` となる行のみ
        Dim maxNo As Long = 0
        ' Example: lines "1 名前：..." and "- 250 名前：..." give maxNo 250. At most six digits are read
        ' per line.
        Dim resMatches = System.Text.RegularExpressions.Regex.Matches(textAll, "(?:^|[\r\n])\s*[-‐-‒–—―ー─]*\s*(\d{1,6})\s+名前\s*[：:]", System.Text.RegularExpressions.RegexOptions.Multiline)
        For Each rm As System.Text.RegularExpressions.Match In resMatches
            Dim num As Long = 0
            If Long.TryParse(rm.Groups(1).Value, num) AndAlso num > maxNo Then
                maxNo = num
            End If
        Next
        If maxNo > 0 Then
            recCnt = maxNo
            reason = "実レス番号最大値"
            Return True
        End If

        ' どのパターンにも一致しない場合は末尾6行を理由に添える
        Dim tailLines As New List(Of String)
        ' The last six lines are scanned, blanks dropped, and the rest joined with " | " into the
        ' reason, so a log shows what the file ended with.
        For idxLast As Integer = Math.Max(0, allLines.Length - 6) To allLines.Length - 1
            Dim tailLine As String = If(allLines(idxLast), "").Trim()
            If tailLine <> "" Then tailLines.Add(tailLine)
        Next

        reason = "どのパターンも不一致"
        If tailLines.Count > 0 Then
            reason &= "/tail=" & String.Join(" | ", tailLines)
        End If
        Return False
    End Function


End Class
