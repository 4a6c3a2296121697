''' <summary>
''' Drives the form as a user would, against the local agent (stubs/snmpd.conf) through the
''' wsnmp32 stand-in.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' The tests take this text appearing in the log as proof that a Get completed.
    ''' </summary>
    Private Const SysDescr As String = "VBDNFW2SNMP test agent"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own form.
    ''' </summary>
    Private ReadOnly mForm As New Global.VBDNFW2SNMP.VBDNFW2SNMP
    Private ReadOnly mSNMPAPI As New Global.VBDNFW2SNMP.SNMPAPI

    Public Sub New()
        mForm.Show()
    End Sub

    ''' <summary>
    ''' Cleans WinSNMP up as often as the test started it, so that each test begins with it shut.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The loop stops at the first result other than 1, once no startup is left open.
        Do While Global.VBDNFW2SNMP.SNMPAPI.SnmpCleanup() = 1
        Loop
        mForm.Dispose()
    End Sub

    Private Function Log() As String
        Return mForm.Controls("RichTextBox1").Text
    End Function

    Private Sub Click(ByVal pButton As String)
        CType(mForm.Controls(pButton), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Pumps the form's messages until the log holds pText, for at most 20 seconds.
    ''' </summary>
    Private Function WaitFor(ByVal pText As String) As Boolean
        Dim lUntil As Date = Now.AddSeconds(20)
        ' The log only changes when the form handles its messages, so the loop pumps them instead
        ' of just sleeping. A timeout returns False rather than throwing, which is why callers
        ' pass Log() as the assertion message.
        Do Until Log().Contains(pText) OrElse Now > lUntil
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return Log().Contains(pText)
    End Function

    Private Function ErrorCount() As Integer
        ' Each logged error adds one prefix, so the count is the number of errors.
        Return Text.RegularExpressions.Regex.Matches(Log(), "SNMP error description:").Count
    End Function

    <Fact>
    Public Sub GetShowsTheAgentsSysDescr()
        Click("Button1")
        Assert.True(WaitFor(SysDescr), Log())
        Assert.Equal(0, ErrorCount())
    End Sub

    <Fact>
    Public Sub GetWithARefusedCommunityLogsTheTimeoutAndTheNextGetWorks()
        ' The agent ignores this community, so no reply comes and the library reports error 108.
        mForm.Controls("TextBox2").Text = "private"
        Click("Button1")
        Assert.True(WaitFor(mSNMPAPI.SnmpApiErrorDescriptions(108)), Log())
        mForm.Controls("TextBox2").Text = "public"
        Click("Button1")
        Assert.True(WaitFor(SysDescr), Log())
    End Sub

    <Fact>
    Public Sub GetWithoutRemoteAddressLogsTheEntityError()
        mForm.Controls("TextBox1").Text = ""
        Click("Button1")
        ' There is no WaitFor here because the entity error is already in the log when the click
        ' returns.
        Assert.Contains(mSNMPAPI.SnmpApiErrorDescriptions(5), Log())
    End Sub

    <Fact>
    Public Sub CloseAfterGetLogsConnectionClosedAndGetWorksAgain()
        Click("Button1")
        Assert.True(WaitFor(SysDescr), Log())
        Click("Button2")
        Assert.Contains("Connection Closed", Log())
        Click("Button1")
        Assert.True(WaitFor(SysDescr), Log())
    End Sub

    <Fact>
    Public Sub CloseWithNothingOpenLogsTwoErrors()
        Click("Button2")
        ' Closing with nothing open logs exactly two errors.
        Assert.Equal(2, ErrorCount())
        Assert.DoesNotContain("Connection Closed", Log())
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheLog()
        ' Logging something first shows that the clear really removes text.
        Click("Button2")
        Click("Button3")
        Assert.Equal("", Log())
    End Sub

End Class
