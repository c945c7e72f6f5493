' Reads license key information from a license manager service on localhost port 1947, shows each
' connected key as a grid row, and lets the user toggle a key's blink state from a checkbox
' column. getHaspInfomation downloads a status page, cuts JSON objects out of it, runs each
' through Deserialize, and names the product with getProductName and getEditionName. When the
' service cannot be reached, the WebException handler checks the hasplms service. It then offers
' to start the service or install it through RunAs, and calls getHaspInfomation again. The grid's
' columns are vendor id, product name, key id and a blink checkbox at index 3.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.ServiceProcess
Imports System.Text
Imports System.Runtime.Serialization.Json

Public Class Form1

    ''' <summary>
    ''' Target for the last JSON object on the device page; cnt must match the JSON key name,
    ''' because Deserialize maps keys to public properties by name.
    ''' </summary>
    Public Class HaspInfoCount
        Public Property cnt() As Integer
    End Class

    ''' <summary>
    ''' One entry of the device list; bli "2" is shown as a checked blink box, and an empty
    ''' configuration makes the loop skip the entry.
    ''' </summary>
    Public Class HaspInfoDetail
        Public Property ndx() As Integer
        Public Property vid() As String
        Public Property haspid() As String
        Public Property bli() As String
        Public Property configuration() As String
    End Class

    Private Sub btnGetInfo_Click(sender As Object, e As EventArgs) Handles btnGetInfo.Click
        getHaspInfomation()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch, so it is called on load, from the button, and again after
    ''' starting or installing the service.
    ''' </summary>
    Public Sub getHaspInfomation()
        '--------------------------------------------------
        '一旦データグリッドをクリア
        '--------------------------------------------------
        If DataGridView1.Rows.Count > 0 Then
            ' Always removes index 0, once per original row, because removing a row shifts the
            ' others up and a growing index would skip rows.
            For i As Integer = 0 To DataGridView1.Rows.Count - 1
                DataGridView1.Rows.RemoveAt(0)
            Next i
        End If

        '--------------------------------------------------
        'ライセンス管理サービスからデータ取得
        '--------------------------------------------------
        Dim wc As New System.Net.WebClient

        Try
            ' DownloadString throws WebException when nothing listens on the port, which sends
            ' control to the service checks below.
            Dim hasp_info As String = wc.DownloadString("http://localhost:1947/_int_/tab_dev.html")
            'recv_dataの｛｝でシリアライズされてる部分を探してJSON文字列だけを抜き出し（max_suffixeがめんどくさいため）
            Dim beginIdx As Integer = hasp_info.LastIndexOf("{")
            ' The last '{' and the last '}' enclose the trailing count object, for example
            ' {"cnt":2}, which is parsed on its own first.
            Dim endIdx As Integer = hasp_info.LastIndexOf("}")
            Dim haspInfoCountStr As String = hasp_info.Substring(beginIdx, endIdx - beginIdx + 1)

            '接続数を取得
            Dim countInfo As HaspInfoCount = Deserialize(Of HaspInfoCount)(haspInfoCountStr)
            ' With no keys there is no device list to split, so a single placeholder row is added
            ' and the method returns.
            If countInfo.cnt() = 0 Then
                DataGridView1.Rows.Add("(HASPが接続されていません。)", "", "", False)
                Exit Sub
            End If

            '全接続情報を取得
            beginIdx = hasp_info.IndexOf("{")
            ' Searching back from just before the count object's '}' finds the closing brace of
            ' the last device object.
            endIdx = hasp_info.LastIndexOf("}", endIdx - 1)
            ' Drops the first device's opening brace and the last device's closing brace. Example:
            ' {a},LF{b} followed by the count object yields "a},LF{b".
            Dim haspInfoStr As String = hasp_info.Substring(beginIdx + 1, endIdx - beginIdx - 1)

            '接続数分繰り返し
            Dim haspInfoArray() As String = Split(haspInfoStr, "}," & vbLf & "{")
            Dim oneDetail As HaspInfoDetail
            Dim connected As Integer = 0
            For i As Integer = 0 To haspInfoArray.Length - 1
                ' Puts back the braces removed by the split and the substring, so each piece
                ' becomes one complete JSON object again.
                oneDetail = Deserialize(Of HaspInfoDetail)("{" & haspInfoArray(i) & "}")
                Dim productName As String = getProductName(oneDetail.vid)

                'プロダクトがMLLの場合にはエディション名を追加
                If oneDetail.vid = "112473" Then
                    productName = productName & getEditionName(oneDetail.haspid)
                End If

                ' Entries with an empty configuration are not shown and are not counted as
                ' connected.
                If oneDetail.configuration() <> "" Then
                    Dim keyIdTemp As String = oneDetail.haspid
                    'ElliはKeyIdに０x00例が含まれているため
                    If keyIdTemp.Substring(0, 2) = "0x" Then
                        keyIdTemp = ""
                    End If
                    ' The fourth cell feeds the checkbox column; adding it here raises
                    ' CellValueChanged for column 3 as well.
                    DataGridView1.Rows.Add(oneDetail.vid, productName, keyIdTemp, oneDetail.bli = "2")
                    connected = connected + 1
                End If
            Next

            ' Covers a list that parsed but whose entries all had an empty configuration.
            If connected = 0 Then
                DataGridView1.Rows.Add("(HASPが接続されていません。)", "", "", False)
            End If

        Catch ex As System.Net.WebException
            'ライセンス管理サービス起動確認
            Dim sc = New ServiceController("hasplms")
            ' ServiceController.Status throws InvalidOperationException when no service with that
            ' name exists, which selects the install branch.
            Try
                If sc.Status = ServiceControllerStatus.Stopped Then
                    Dim messageBoxResult As DialogResult = MessageBox.Show("ライセンス管理サービスが起動していません。" & vbNewLine & "サービスを起動しますか？", "サービス起動",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If messageBoxResult = DialogResult.Yes Then
                        ' RunAs waits for cmd to finish before the reload. The second command sets
                        ' the service to start automatically, but only runs if net start
                        ' succeeded.
                        RunAs("cmd", "/c net start hasplms && sc config hasplms start= auto")
                        getHaspInfomation()
                    ElseIf messageBoxResult = DialogResult.No Then
                    End If
                End If
            Catch ex2 As InvalidOperationException
                'サービス自体が存在しない場合
                Dim messageBoxResult As DialogResult = MessageBox.Show("ライセンス管理サービスが存在しません。" & vbNewLine & "HASP Driverをインストールしますか？", "ドライバインストール",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If messageBoxResult = DialogResult.Yes Then
                    Dim pathStr As String = Application.StartupPath
                    Dim fi1 As FileInfo = New FileInfo(pathStr & "\data\hasp.bin")
                    '拡張子を変更してコピー
                    Dim fi2 As FileInfo = fi1.CopyTo(pathStr & "\data\haspdinst.exe", True)
                    RunAs(pathStr & "\data\haspdinst.exe", "-i -v")
                    ' The copy can be deleted here because RunAs has already waited for the
                    ' installer process to exit.
                    fi2.Delete()
                    getHaspInfomation()
                ElseIf messageBoxResult = DialogResult.No Then
                End If
            End Try

        Finally
            '一応閉じる
            wc.Dispose()
        End Try
    End Sub

    '--------------------------------------------------
    'runas関数
    '引数：strExecName		実行file名(フルパス必須)
    '                       .exe,.com,.batなど実行ファイルならなんでも可
    '      strArguments		実行する際の引数
    '      strUserName		実行するユーザー名(UPN形式だとbad formatとなる模様)
    '      strPassword		パスワード
    '      (ユーザー名、パスワードの受け渡しする場合にはUseShellExecute = falseとすること)
    '戻り：true				正常終了
    '      false            異常終了
    '--------------------------------------------------
    Public Function RunAs(ByVal strExecName As String, ByVal strArguments As String,
                                    Optional ByVal strUserName As String = "", Optional ByVal strPassword As String = "") As Boolean
        Dim myProcInfo As New ProcessStartInfo
        ' The "runas" verb needs shell execution and shows the elevation prompt.
        myProcInfo.UseShellExecute = True
        myProcInfo.Verb = "runas"
        myProcInfo.FileName = strExecName
        myProcInfo.Arguments = strArguments
        myProcInfo.CreateNoWindow = True

        If strUserName <> "" Then
            '--------------------------------------------------
            '昇格対象のユーザーが指定されている場合
            '--------------------------------------------------
            '対象ユーザー設定
            myProcInfo.UserName = strUserName
            '対象ユーザー用パスワード設定
            '１文字ずつチェックしてセキュアスプリングに追加して行かないといけない
            Dim password As New SecureString
            For Each c As Char In strPassword.ToCharArray
                password.AppendChar(c)
            Next
            'プロセスの起動
            myProcInfo.Password = password
            ' Process credentials require UseShellExecute False, so the runas verb no longer
            ' applies when a user name is given.
            myProcInfo.UseShellExecute = False
        End If

        ' The result stays True unless Process.Start throws Win32Exception, which also covers the
        ' user cancelling the elevation prompt.
        RunAs = True

        Dim myProc As Process
        Try
            myProc = Process.Start(myProcInfo)
            ' Blocks the UI thread until the child exits, so callers can reload or delete files
            ' afterwards.
            myProc.WaitForExit()
        Catch ex As Win32Exception
            Debug.Print(ex.Message)
            RunAs = False
        End Try

    End Function
    '--------------------------------------------------
    Public Function Deserialize(Of T)(ByVal json As String) As T
        ' DataContractJsonSerializer reads the UTF-8 bytes of the string and matches JSON keys to
        ' T's public properties by name.
        With New DataContractJsonSerializer(GetType(T))
            Using ms As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(json))
                Return CType(.ReadObject(ms), T)
            End Using
        End With
    End Function

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Maps vendor id strings to display names; an unknown id gives an empty name, but the row is
    ''' still added.
    ''' </summary>
    Private Function getProductName(venderId As String) As String
        Select Case venderId
            Case "112473"
                Return "Multi LABELIST"
            Case "22952"
                Return "Multi LABELIST V4 Standard"
            Case "22951"
                Return "Multi LABELIST V4 Lite"
            Case "22183"
                Return "Multi LABELIST me Standard"
            Case "16211"
                Return "Multi LABELIST me Lite"
            Case "94477"
                Return "SmaPri Designer"
            Case "92710"
                Return "LabelianⅡ"
            Case "15441"
                Return "Labelian"
            Case "92714"
                Return "Design LABELIST"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns a suffix that starts with a space, appended to the product name, or a marker string
    ''' on a download or parse error.
    ''' </summary>
    Private Function getEditionName(keyId As String) As String
        '--------------------------------------------------
        'ライセンス管理サービスからデータ取得
        '--------------------------------------------------
        Dim wc As New System.Net.WebClient
        Dim tab_prod As String
        Try
            tab_prod = wc.DownloadString("http://localhost:1947/_int_/tab_prod.html?haspid=" & keyId)
        Catch ex As Exception
            Return "!取得エラー!"
        End Try

        '対象のproduct_IDがない場合にエラーになるためエラー処理が必要
        If tab_prod.IndexOf("prid:") = -1 Then
            Return "!取得エラー!"
        End If

        ' Starts 6 characters after "prid:" and ends 4 characters before "prname". Example:
        ' "prid:" at index 10 and "prname" at 22 give start 16 and length 22-4-16 = 2.
        Dim versionNumber As String = tab_prod.Substring(tab_prod.IndexOf("prid:") + 6, tab_prod.IndexOf("prname") - 4 - (tab_prod.IndexOf("prid:") + 6))

        Select Case versionNumber
            Case "3"
                Return " V5 Demo（サトー社員専用）"
            Case "4"
                Return " V5 Standard"
            Case "5"
                Return " V5 Designer"
            Case "6"
                Return " V5 Lite"
            Case "7"
                Return " V5 Plus"
            Case "63"
                Return " V6 Demo（サトー社員専用）"
            Case "64"
                Return " V6 Standard"
            Case "66"
                Return " V6 Lite"
            Case "67"
                Return " V6 Plus"
            Case Else
                Return "!エディション未定義!"
        End Select

    End Function

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        getHaspInfomation()
    End Sub

    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        ' Only row header cells of data rows are handled: column index -1 with row index 0 or
        ' more.
        If e.ColumnIndex < 0 And 0 <= e.RowIndex Then
            '行ヘッダーを描画する
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)

            'HorizontalAlignment.Rightのようにしたい場合は、
            'DrawStringではなくTextRendererを使い、
            'フラグを指定して描画する
            Dim rect As Rectangle = e.CellBounds

            ' Shrinks the cell by 2 pixels on each side so the right-aligned number does not touch
            ' the border.
            rect.Inflate(-2, -2)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), e.CellStyle.Font, rect, e.CellStyle.ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)

            '描画が終わったことを知らせる
            e.Handled = True
        End If
    End Sub

    Private Sub DataGridView1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        Dim onOffVal As String

        ' Only the checkbox column reacts, and the header row (index -1) is excluded.
        If e.ColumnIndex = 3 And e.RowIndex <> -1 Then
            If DataGridView1.Rows(e.RowIndex).Cells(3).Value = True Then
                onOffVal = "blinkon="
            Else
                onOffVal = "blinkoff="
            End If

            ' The key id comes from column 2, which holds an empty string for ids that began with
            ' "0x".
            Dim keyId As String = DataGridView1.Rows(e.RowIndex).Cells(2).Value

            '--------------------------------------------------
            'ライセンス管理サービスへリクエスト
            '--------------------------------------------------
            Dim wc As New System.Net.WebClient
            wc.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            wc.Headers.Add("Cookie", "hasplmlang=_int_")
            Try
                ' Sends the blink request as a GET whose query is blinkon= or blinkoff= followed
                ' by the key id; the response is ignored.
                wc.DownloadString("http://localhost:1947/_int_/action.html?" + onOffVal + keyId)
            Catch ex As Exception
                '取得エラー時に何もしない
            End Try
        End If
    End Sub

    Private Sub DataGridView1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridView1.CurrentCellDirtyStateChanged
        ' Committing at once makes CellValueChanged fire on each click, instead of only when the
        ' checkbox cell loses focus.
        If DataGridView1.CurrentCellAddress.X = 3 AndAlso DataGridView1.IsCurrentCellDirty = True Then
            DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub btnDriverInfo_Click(sender As Object, e As EventArgs) Handles btnDriverInfo.Click
        '--------------------------------------------------
        'ライセンス管理サービスからランタイム情報取得
        '--------------------------------------------------
        Dim wc As New System.Net.WebClient
        Try
            Dim hasp_diag As String = wc.DownloadString("http://localhost:1947/_int_/tab_diag2.html")

            'recv_dataの「drivers\|ver:と</font>に囲まれた部分をドライバの情報として取得している
            Dim beginIdx As Integer = hasp_diag.LastIndexOf("drivers")
            ' Takes the first "thr" after the last "drivers" as the end marker of the driver text.
            Dim lastIdx As Integer = hasp_diag.IndexOf("thr", beginIdx)
            ' The text starts 9 characters after "drivers" and ends 5 characters before "thr".
            ' Example: "drivers" at 100 and "thr" at 150 give start 109 and length 36.
            Dim haspDriverInfo As String = hasp_diag.Substring(beginIdx + 9, lastIdx - beginIdx - 14)

            ' Each "$" separates driver entries and becomes a blank line; "|" within an entry
            ' becomes " - ".
            Dim message As String = haspDriverInfo.Replace("$", vbNewLine & vbNewLine).Replace("|", " - ")

            '結果をポップアップ表示
            MessageBox.Show(message, "HASP Runtime Infomation")


        Catch ex As System.Net.WebException
            'ライセンス管理サービス起動確認
            Dim sc = New ServiceController("hasplms")
            Try
                If sc.Status = ServiceControllerStatus.Stopped Then
                    Dim messageBoxResult As DialogResult = MessageBox.Show("ライセンス管理サービスが起動していません。" & vbNewLine & "サービスを起動しますか？", "サービス起動",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If messageBoxResult = DialogResult.Yes Then
                        RunAs("cmd", "/c net start hasplms && sc config hasplms start= auto")
                        ' After starting the service this reloads the key grid, not the driver
                        ' popup, so the button must be pressed again to see driver info.
                        getHaspInfomation()
                    ElseIf messageBoxResult = DialogResult.No Then
                    End If
                End If
            Catch ex2 As InvalidOperationException
                'サービス自体が存在しない場合
                Dim messageBoxResult As DialogResult = MessageBox.Show("ライセンス管理サービスが存在しません。" & vbNewLine & "HASP Driverをインストールしますか？", "ドライバインストール",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If messageBoxResult = DialogResult.Yes Then
                    Dim pathStr As String = Application.StartupPath
                    Dim fi1 As FileInfo = New FileInfo(pathStr & "\data\hasp.bin")
                    '拡張子を変更してコピー
                    Dim fi2 As FileInfo = fi1.CopyTo(pathStr & "\data\haspdinst.exe", True)
                    RunAs(pathStr & "\data\haspdinst.exe", "-i -v")
                    fi2.Delete()
                    getHaspInfomation()
                ElseIf messageBoxResult = DialogResult.No Then
                End If
            End Try

        Finally
            '閉じる
            wc.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the installer copy twice, first with "-r -purge" and then with "-i -v"; each RunAs
    ''' waits, so the second starts only after the first exits.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim pathStr As String = Application.StartupPath
        Dim fi1 As FileInfo = New FileInfo(pathStr & "\data\hasp.bin")
        '拡張子を変更してコピー
        Dim fi2 As FileInfo = fi1.CopyTo(pathStr & "\data\haspdinst.exe", True)
        RunAs(pathStr & "\data\haspdinst.exe", "-r -purge")
        RunAs(pathStr & "\data\haspdinst.exe", "-i -v")
        fi2.Delete()
    End Sub
End Class
