Imports System.IO
Imports System.Reflection
Imports Xunit

' Drives Form1 as the program joins it, against the license manager stand-in (stubs/hasplms) run as
' the service hasplms through the stand-ins stubs/cmd and stubs/hasp.bin, on a register of its own.
Public Class Form1Tests
    Implements IDisposable

    Private Shared ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
    ''' <summary>
    ''' This is not the hasp-services folder that ServiceController falls back to, so the service
    ''' register the tests build is kept apart from it.
    ''' </summary>
    Private Shared ReadOnly Register As String = Path.Combine(Path.GetTempPath(), "hasp-services-tests")
    Private Shared ReadOnly Keys As String = Path.Combine(Register, "keys.txt")
    ''' <summary>
    ''' Dispose deletes the whole data folder holding this file, including the haspdinst.exe copy
    ''' that Stage puts beside it.
    ''' </summary>
    Private Shared ReadOnly Staged As String = Path.Combine(Application.StartupPath, "data", "hasp.bin")
    ''' <summary>
    ''' This is the row Rows gives for the constructor's default key (vendor 112473, product 64) as
    ''' an unticked row.
    ''' </summary>
    Private Const Listed As String = "112473,Multi LABELIST V6 Standard,1234567890,False"
    Private Const StartQuestion As String = "ライセンス管理サービスが起動していません。" & vbNewLine & "サービスを起動しますか？"
    Private ReadOnly form As New Form1

    ''' <summary>
    ''' These run once, before any test instance exists, and child processes inherit them:
    ''' HASP_SERVICES points ServiceController at the test register, and RegisterStopped reads
    ''' HASPLMS to build the service command.
    ''' </summary>
    Shared Sub New()
        ' The colon separator assumes a Unix PATH.
        Environment.SetEnvironmentVariable("PATH", Stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("HASP_SERVICES", Register)
        Environment.SetEnvironmentVariable("HASPLMS", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hasplms.exe"))
        Environment.SetEnvironmentVariable("HASP_KEYS", Keys)
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the one-key file; tests
    ''' that need other keys overwrite it.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Register)
        WriteKeys("key|112473|1234567890|HASP HL Pro|64")
    End Sub

    ''' <summary>
    ''' This runs after each test: the -r run stops and removes hasplms, so no test inherits a
    ''' running service.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Installer("-r")
        If File.Exists(Staged) Then Directory.Delete(Path.GetDirectoryName(Staged), True)
    End Sub

    Private Shared Sub WriteKeys(ParamArray lines As String())
        File.WriteAllLines(Keys, lines)
    End Sub

    ' Places the driver installer stand-in where the form looks for it, beside the test host, with a
    ' copy left over from an interrupted run.
    Private Shared Sub Stage()
        Directory.CreateDirectory(Path.GetDirectoryName(Staged))
        ' File.Copy here does not overwrite, so this throws if a previous test left Staged behind.
        File.Copy(Path.Combine(Stubs, "hasp.bin"), Staged)
        File.Copy(Staged, Path.Combine(Path.GetDirectoryName(Staged), "haspdinst.exe"))
    End Sub

    Private Shared Function Pid() As String
        Return File.ReadAllText(Path.Combine(Register, "hasplms.pid"))
    End Function

    ' Registers hasplms, stopped.
    Private Shared Sub RegisterStopped()
        ' This writes NAME.cmd but no NAME.pid, so ServiceController reports Stopped instead of
        ' throwing "not found".
        File.WriteAllText(Path.Combine(Register, "hasplms.cmd"), "mono '" & Environment.GetEnvironmentVariable("HASPLMS") & "' '" & Keys & "'")
    End Sub

    ' Runs the driver installer stand-in: -i installs and starts hasplms, -r stops and removes it.
    Private Shared Sub Installer(args As String)
        ' Waiting for exit makes sure the service has settled before the form queries it.
        Using p = Process.Start(Path.Combine(Stubs, "hasp.bin"), args)
            p.WaitForExit()
        End Using
    End Sub

    Private ReadOnly Property Grid As DataGridView
        Get
            Return CType(form.Controls("DataGridView1"), DataGridView)
        End Get
    End Property

    Private Function Rows() As String()
        ' Each row becomes its cell values joined by commas, and a Nothing value gives an empty
        ' field, e.g. "94477,SmaPri Designer,,False".
        Return Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToArray()
    End Function

    ' Answers the next message box with the button of that text; the list gets its message.
    Private Shared Function Answer(button As String) As List(Of String)
        ' The message box is modal, so call this before the action that shows it; the timer still
        ' ticks inside the modal loop and fills the returned list afterwards.
        Dim messages As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                If box Is Nothing Then Return
                ' Stopping at the first box captures exactly one message and answers one box per
                ' call.
                timer.Stop()
                ' This reflects on a private field of Mono's MessageBoxForm, so it depends on that
                ' runtime's internals.
                messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
            End Sub
        timer.Start()
        Return messages
    End Function

    Private Sub Click(button As String)
        CType(form.Controls(button), Button).PerformClick()
    End Sub

    ' Ticks or clears the first row's blink box as Mono's grid does on a click, and ends the edit as
    ' leaving the cell does: Mono never raises CurrentCellDirtyStateChanged.
    Private Sub Tick(value As Boolean)
        ' Column 3 holds the blink check box.
        Grid.CurrentCell = Grid.Rows(0).Cells(3)
        Grid.BeginEdit(False)
        CType(Grid.CurrentCell, DataGridViewCheckBoxCell).EditingCellFormattedValue = value
        Grid.EndEdit()
    End Sub

    <Fact>
    Public Sub StartAndRefreshListTheKeys()
        ' The assertion expects the 16211 key, with its empty configuration and product, to be
        ' left out of the list.
        WriteKeys("key|112473|1234567890|HASP HL Pro|64", "key|94477|0x00000012AB|Sentinel HL|", "key|16211|555666777||")
        Installer("-i")
        form.Show()
        Assert.Equal({Listed, "94477,SmaPri Designer,,False"}, Rows())
        WriteKeys("key|22952|987654321|HASP HL Basic|")
        Click("btnGetInfo")
        Assert.Equal({"22952,Multi LABELIST V4 Standard,987654321,False"}, Rows())
    End Sub

    <Fact>
    Public Sub PlaceholderWhereNoRowIsLeft()
        WriteKeys("key|16211|555666777||")
        Installer("-i")
        form.Show()
        Assert.Equal({"(HASPが接続されていません。),,,False"}, Rows())
        ' With no lines at all, the page reports cnt 0, and the same placeholder row is expected.
        WriteKeys()
        Click("btnGetInfo")
        Assert.Equal({"(HASPが接続されていません。),,,False"}, Rows())
    End Sub

    <Fact>
    Public Sub EditionLookupErrors()
        ' The first key has no product ID, so the product page comes back as "[]"; the second has
        ' product 99.
        WriteKeys("key|112473|1234567890|HASP HL Pro|", "key|112473|1234567891|HASP HL Pro|99")
        Installer("-i")
        form.Show()
        Assert.Equal({"112473,Multi LABELIST!取得エラー!,1234567890,False", "112473,Multi LABELIST!エディション未定義!,1234567891,False"}, Rows())
    End Sub

    <Fact>
    Public Sub BlinkBoxReachesTheLicenseManager()
        Installer("-i")
        form.Show()
        Tick(True)
        Click("btnGetInfo")
        Assert.Equal({"112473,Multi LABELIST V6 Standard,1234567890,True"}, Rows())
        Tick(False)
        Click("btnGetInfo")
        Assert.Equal({Listed}, Rows())
    End Sub

    <Fact>
    Public Sub DriverInfoShowsTheDriverList()
        WriteKeys("driver|haspnt|8.43|2022-05-10", "driver|hardlock|3.25|2019-11-02")
        Installer("-i")
        form.Show()
        Dim messages = Answer("OK")
        Click("btnDriverInfo")
        Assert.Equal({"haspnt - 8.43 - 2022-05-10" & vbNewLine & vbNewLine & "hardlock - 3.25 - 2019-11-02"}, messages)
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        Installer("-i")
        form.Show()
        Click("btnExit")
        ' Processing pending messages lets the close finish before IsDisposed is checked.
        Application.DoEvents()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub StoppedServiceAnsweredYesIsStartedAndListed()
        ' The service is registered but never started, so the form meets a stopped service.
        RegisterStopped()
        Dim messages = Answer("Yes")
        form.Show()
        Assert.Equal({StartQuestion}, messages)
        Assert.Equal({Listed}, Rows())
    End Sub

    <Fact>
    Public Sub StoppedServiceAnsweredNoStartsNothingAndDriverInfoOffersAgain()
        RegisterStopped()
        Dim messages = Answer("No")
        form.Show()
        Assert.Equal({StartQuestion}, messages)
        Assert.False(File.Exists(Path.Combine(Register, "hasplms.pid")))
        Assert.Empty(Rows())
        ' The second answer is armed before the click, because btnDriverInfo raises the same start
        ' question.
        messages = Answer("Yes")
        Click("btnDriverInfo")
        Assert.Equal({StartQuestion}, messages)
        Assert.Equal({Listed}, Rows())
    End Sub

    <Fact>
    Public Sub MissingServiceAnsweredYesInstallsTheDriver()
        ' Nothing is registered, so ServiceController throws "not found" and the form offers to
        ' install the staged driver.
        Stage()
        Dim messages = Answer("Yes")
        form.Show()
        Assert.Equal({"ライセンス管理サービスが存在しません。" & vbNewLine & "HASP Driverをインストールしますか？"}, messages)
        Assert.Equal({Listed}, Rows())
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(Staged), "haspdinst.exe")))
    End Sub

    <Fact>
    Public Sub UpdateReinstallsTheDriver()
        Stage()
        Installer("-i")
        form.Show()
        Dim before = Pid()
        Click("btnUpdate")
        ' A different PID shows the update stopped hasplms and started a new process.
        Assert.NotEqual(before, Pid())
        Click("btnGetInfo")
        Assert.Equal({Listed}, Rows())
    End Sub
End Class
