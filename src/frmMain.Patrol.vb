' Runs one asynchronous patrol over the thread list stored in the JSON file. Each entry's page is
' downloaded into a temp folder under a four-digit index name. htmlRead then turns the pages into
' text files, per the existing comment, with the same index. A second pass parses each text file
' for the post count, records the increase, moves the text into the save folder and copies the
' page into the html folder. Both loops must walk setWorkList in the same order, because the index
' is the only link between an entry and its files. _patrolWorking blocks re-entry, and Finally
' clears the temp folder.
Imports System.Text
Imports System.Text.Json
Imports System.IO
Imports System.Net.Mail
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Async Sub btnPatrol_Click(sender As Object, e As EventArgs) Handles btnPatrol.Click
        ' An Async Sub returns to the message loop at its first Await, so the button can be
        ' clicked again mid-run; this flag rejects that second run.
        If _patrolWorking Then
            StsStrip1.Text = "巡回中です"
            Return
        End If
        _patrolWorking = True
        Dim hcom As New cHttpCom
        Dim wrkPath As String = Path.Combine(strPath, "temp")

        'less than 1000 <> skip
        Dim total As Long = 0
        Dim itemCount As Long = 0
        Dim fileName As String = ""
        Dim destPath As String = ""
        Dim saveFileName As String = ""

        ' LockFlg 1 blocks patrolling; Form2 sets it to 0 after a successful registration.
        If LockFlg = 1 Then
            MessageBox.Show(ExpirationOfaTerm, "Warnning")
            _patrolWorking = False
            Return
        End If
        Dim wrkHtmlPath As String = Path.Combine(strPath, "html")
        If Not Directory.Exists(wrkHtmlPath) Then
            Directory.CreateDirectory(wrkHtmlPath)
        End If

        Try
            FormCtl(False)
            txtThreadName.Text = ""
            txtSearch.Text = ""
            rtxtWResult.Text = ""
            tbctl.SelectedTab = tbpg3

            ' Makes non-Unicode code pages available to Encoding on .NET Core and later.
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)

            Dim setWorkList As List(Of clsJson.bbsInfo) = clsJson.bbsInfo.ReadJson(jsonFilePath)


            StsStrip1.Text = "サイト巡回中.."
            If Not Directory.Exists(wrkPath) Then
                Directory.CreateDirectory(wrkPath)
            Else
                ' Clearing leftovers ensures that Directory.GetFiles below sees only this run's
                ' pages.
                DeleteAllContentsInFolder(wrkPath)
            End If

            total = setWorkList.Count
            ' Exit Sub inside Try still runs Finally, so the flag is reset and the controls are
            ' re-enabled.
            If total <= 0 Then
                StsStrip1.Text = "巡回完了(対象データなし)"
                MsgBox("巡回終了(対象データなし)")
                Exit Sub
            End If
            itemCount = 0

            For Each bbsInfo As clsJson.bbsInfo In setWorkList
                itemCount += 1
                StsStrip1.Text = $"巡回中..html取得({itemCount}/{total})"

                ' 1000レス以上はスキップ num>=1000
                If bbsInfo.numberOfPosts >= 1000 Then
                    bbsInfo.numberOfPostsAdd = 0
                    bbsInfo.status = $"Skip(>=1000) {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                    Continue For
                End If
                ' For example, the 7th entry becomes 0007.html; skipped entries still consume an
                ' index, leaving gaps that the second loop reproduces with its own counter.
                fileName = itemCount.ToString("D4") & ".html"
                destPath = Path.Combine(wrkPath, fileName)

                'dat落ち
                Try
                    ' On failure, the status starts with DL_Error, which the second loop tests to
                    ' leave the entry alone.
                    Await hcom.DownloadHtmlAsync(bbsInfo.webUrl, destPath, gUserAgent)
                    bbsInfo.status = $"DL_OK {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                Catch ex As Exception
                    bbsInfo.numberOfPostsAdd = 0
                    bbsInfo.status = $"DL_Error {ex.GetType().Name}: {ex.Message} {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                End Try

                'Throttle: 50ms
                Await Task.Delay(50)
            Next

            Dim fileList As String() = Directory.GetFiles(wrkPath, "*.html")
            If fileList IsNot Nothing AndAlso fileList.Length > 0 Then
                ' Called only when at least one page was downloaded.
                Await htmlRead(fileList, wrkPath, 0)
            End If

            Dim SaveTo As String = txtSavePath.Text
            If String.IsNullOrWhiteSpace(SaveTo) Then
                ' This is thrown inside the outer Try, so the JSON is never written and the first
                ' loop's statuses are lost.
                Throw New Exception("保存先が未設定です")
            End If
            ' 保存先が存在しなければ作成（深さ無制限）
            If Not Directory.Exists(SaveTo) Then
                Directory.CreateDirectory(SaveTo)
            End If

            ' Restarting at 0 makes this counter match the download loop's numbering.
            itemCount = 0

            For Each bbsInfo As clsJson.bbsInfo In setWorkList
                itemCount += 1
                StsStrip1.Text = $"巡回中..ファイル移動({itemCount}/{total})"

                ' 1000レス以上はスキップ num>=1000
                If bbsInfo.numberOfPosts >= 1000 Then
                    Continue For
                End If
                ' ダウンロード失敗は DL_Error の status のまま残す
                If bbsInfo.status.StartsWith("DL_Error") Then
                    Continue For
                End If

                ' Uses the same index as the downloaded page, e.g. 0007.txt for 0007.html.
                Dim workFileName As String = itemCount.ToString("D4") & ".txt"
                Dim wrkFilePath As String = Path.Combine(wrkPath, workFileName)

                ' .txt の件数解析

                Dim afterNumber As Long = 0
                ' Captured before numberOfPosts is overwritten below, since the increase depends
                ' on it.
                Dim prevNumber As Long = bbsInfo.numberOfPosts
                Dim extractReason As String = ""

                If Not File.Exists(wrkFilePath) Then
                    ' txt が無ければスキップ（html_readで作られている前提）
                    bbsInfo.numberOfPostsAdd = 0
                    bbsInfo.status = $"Error!! txtが見つかりません({workFileName}) {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                    Continue For
                End If

                Dim enc As String = ""


                ' enc is passed in and then quoted in the error and warning statuses.
                Dim bodyText As String = ReadTextAuto(wrkFilePath, enc)

                Dim extractedTitleFromHtml As String = ""

                '先頭タイトル取得
                Dim bodyLines As String() =
    bodyText.Replace(vbCrLf, vbLf).
             Replace(vbCr, vbLf).
             Split({vbLf}, StringSplitOptions.None)
                Dim addNum As Long
                ' The first non-blank trimmed line becomes the title candidate, used as a fallback
                ' save name and bbsName.
                For Each bodyLine In bodyLines
                    Dim t = If(bodyLine, "").Trim()
                    If t.Length > 0 Then
                        extractedTitleFromHtml = t
                        Exit For
                    End If
                Next

                ' 「全 ....レス、....KB) *このスレは....」 を抽出
                ' 抽出対象（例）: "11 ( + 3 ?)" の "11" をレス数として使う

                If Not TryExtractRecCnt(bodyLines, afterNumber, extractReason) Then
                    bbsInfo.numberOfPostsAdd = 0
                    bbsInfo.status =
                        $"Error!! 取得件数を抽出できません({extractReason}/enc={enc}) {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                    Continue For
                End If
                ' 最終スレ数が 0 以下はスキップ
                If afterNumber <= 0 Then
                    bbsInfo.numberOfPostsAdd = 0
                    bbsInfo.status = $"Error!! 取得件数が0以下({extractReason}/enc={enc}) {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                    Continue For
                End If

                ' 前回比 Add（1000超えたら 0）
                addNum = afterNumber - prevNumber
                ' For example, prev 950 and after 980 give Add 30; prev 980 and after 975 give Add
                ' 0 and a Warn status. The new count is stored either way.
                If prevNumber >= 1000 Then
                    addNum = 0
                ElseIf addNum < 0 Then
                    addNum = 0
                    bbsInfo.status =
                        $"Warn!! 取得件数が減少({prevNumber}->{afterNumber}/{extractReason}/enc={enc}) {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                End If

                bbsInfo.numberOfPostsAdd = addNum
                bbsInfo.numberOfPosts = afterNumber
                ' Keeps a Warn status; otherwise Success replaces the earlier DL_OK.
                If Not bbsInfo.status.StartsWith("Warn!!") Then
                    bbsInfo.status = $"Success {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                End If

                ' 移動先ファイル名（bbsName）を決める（相談スレ対応含む）
                If Not String.IsNullOrEmpty(bbsInfo.fileName) Then
                    ' 既存の fileName がある場合は、そのファイル名で保存
                    saveFileName = bbsInfo.fileName & ".txt"
                ElseIf Not String.IsNullOrEmpty(extractedTitleFromHtml) Then
                    ' fileName が空ならタイトルから取得
                    saveFileName = extractedTitleFromHtml & ".txt"
                ElseIf Not String.IsNullOrEmpty(bbsInfo.bbsName) Then
                    ' bbsNameで保存
                    saveFileName = bbsInfo.bbsName & ".txt"
                Else
                    ' 最後の保険
                    saveFileName = workFileName
                End If

                ' 保存先へ移動
                Try
                    ' If the move fails, numberOfPosts has already been updated above; only Add
                    ' and status are reset.
                    MoveFileToSavePath(wrkFilePath, SaveTo, saveFileName)
                Catch exMove As Exception
                    bbsInfo.numberOfPostsAdd = 0
                    bbsInfo.status =
        $"Error!! ファイル移動失敗({exMove.GetType().Name}:{exMove.Message}) {DateTime.Now:yyyy/MM/dd HH:mm:ss}"
                    Continue For
                End Try


                If String.IsNullOrEmpty(bbsInfo.bbsName) AndAlso
   Not String.IsNullOrEmpty(extractedTitleFromHtml) Then
                    ' Filled only when empty and only after a successful move.
                    bbsInfo.bbsName = extractedTitleFromHtml
                End If

                ' 同じ番号の .html をコピーして html に保存（保存先にすでにあれば上書き）
                Try
                    ' The page is found by the same index as the text file.
                    Dim htmlSourcePath As String = Path.Combine(wrkPath, itemCount.ToString("D4") & ".html")

                    ' ベース名は保存ファイル名（.txtを除いた部分）を使う
                    Dim htmlBaseName As String = Path.GetFileNameWithoutExtension(saveFileName)

                    ' 追加のサニタイズが必要ならここで（環境により不要）
                    htmlBaseName = GetSafeFileName(htmlBaseName)

                    ' The page shares the text file's base name, apart from what GetSafeFileName
                    ' changes.
                    Dim htmlSaveTo As String = Path.Combine(wrkHtmlPath, htmlBaseName & ".html")

                    ' A page saved earlier under the same base name is replaced.
                    If File.Exists(htmlSourcePath) Then
                        ' 上書き
                        File.Copy(htmlSourcePath, htmlSaveTo, overwrite:=True)
                    End If
                Catch exHtml As Exception
                    ' html 保存失敗は致命にしないならログだけ
                    bbsInfo.status =
        $"{bbsInfo.status} / HtmlSaveErr:{exHtml.GetType().Name}"
                End Try

                ' 軽いスロットル
                Await Task.Delay(10)
            Next

            TreeSettingUpd("")
            txtThread.Text = ""

            tbctl.SelectedTab = tbpg3

            ' Writes every entry, including skipped and failed ones, with its status and counts.
            clsJson.JsonFileManager.WriteJson(jsonFilePath, setWorkList)

            LoadDataIntoDataGridView()

            StsStrip1.Text = "巡回完了"

            MsgBox("巡回終了")

        Catch ex As Exception
            StsStrip1.Text = "巡回エラー"
            ' Any exception lands here before the JSON write, so the file keeps its previous
            ' contents.
            MsgBox("巡回中に例外: " & ex.Message)
        Finally
            ' work クリア
            ClearTempFolder(wrkPath)
            ' Runs after normal completion, Exit Sub or an exception, re-enabling the controls and
            ' releasing the re-entry flag.
            FormCtl(True)

            _patrolWorking = False
        End Try

    End Sub
End Class
