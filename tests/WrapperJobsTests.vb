' The service's state is one for the whole process, as one service serves all its clients,
' so the tests take turns with it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class WrapperJobsTests

    ''' <summary>
    ''' Gives every settings field a non-default value and fills each table, so a field lost on the
    ''' way through the wrapper shows as a mismatch. The socket and attachment tests reuse it and
    ''' replace only the server table or the paths.
    ''' </summary>
    Friend Shared Function FullInfo() As COMObjects.GlobalSocketInfo
        Return New COMObjects.GlobalSocketInfo With {
            .StartSentinel = "<STX>", .EndSentinel = "<ETX>", .SessionID = "S-42", .KeyVersion = "KV3", .NumKeys = 2,
            .SERVER_VERSION = "7.1", .SERVER_VERSION_INFO = "7.1 build 9", .TELTANORMode = "PROD", .KeyIndex1 = 4, .KeyIndex2 = 5,
            .EncryptionKeys = {New COMObjects.EncryptionKey(1, "K1"), New COMObjects.EncryptionKey(2, "K2")},
            .KeyString1 = "KS1", .KeyString2 = "KS2", .ConnectionWaitTime = 30, .KeepAliveTime = 60, .EnableLogging = True,
            .ServerDataType = "EBCDIC", .TELTANORPathDataRoot = "/data/root", .TELTANORPathDataQCCUser = "/data/qcc",
            .Username = "jdoe", .ServerUsername = "JDOE1", .UserDiNo = "07", .UserYear = "2026", .UserSite = "North",
            .ServerInfoTable = {New COMObjects.ServerInfo(COMObjects.ServerType.HP, COMObjects.ServerNames.GL01, "127.0.0.1", "7001")},
            .UsersecInfoTable = {New COMObjects.UsersecInfo("AttachmentSuperUser", "Y"), New COMObjects.UsersecInfo("Approver", "N")}}
    End Function

    ''' <summary>
    ''' Compares public property values found on expected's type by reflection and reads the same
    ''' properties from actual. Arrays are checked by length and then element by element, so
    ''' EncryptionKey, ServerInfo and UsersecInfo entries are compared field by field. A Nothing
    ''' value is not an Array, so it goes to Assert.Equal like any plain value.
    ''' </summary>
    Private Shared Sub AssertSameProperties(ByVal expected As Object, ByVal actual As Object)
        For Each prop In expected.GetType().GetProperties()
            Dim want As Object = prop.GetValue(expected)
            Dim got As Object = prop.GetValue(actual)
            If TypeOf want Is Array Then
                Assert.Equal(CType(want, Array).Length, CType(got, Array).Length)
                For i As Integer = 0 To CType(want, Array).Length - 1
                    AssertSameProperties(CType(want, Array).GetValue(i), CType(got, Array).GetValue(i))
                Next
            Else
                Assert.Equal(want, got)
            End If
        Next
    End Sub

    <Fact>
    Public Sub TestInterfaceAnswersWithoutTheService()
        ' TestInterface is expected to answer without any Connect first.
        Assert.StartsWith("Interface OK - ", New COMWrapper().TestInterface())
    End Sub

    <Fact>
    Public Sub TestWrapperAnswersWithTheMessage()
        Assert.Contains("are you there", New COMWrapper().TestWrapper("are you there"))
    End Sub

    <Fact>
    Public Sub ConnectAndDisconnectRaiseTheChannelEvents()
        Dim wrapper As New COMWrapper()
        Dim events As New List(Of String)
        AddHandler wrapper.ChannelOpening, Sub(info) events.Add("Opening " & info)
        AddHandler wrapper.ChannelOpened, Sub(info) events.Add("Opened " & info)
        AddHandler wrapper.ChannelClosing, Sub(info) events.Add("Closing " & info)
        AddHandler wrapper.ChannelClosed, Sub(info) events.Add("Closed " & info)

        Dim first As String = wrapper.Connect("ChannelApp")
        ' A second Connect with the same name must still get a different token and raise its own
        ' Opening and Opened pair.
        Dim second As String = wrapper.Connect("ChannelApp")
        wrapper.Disconnect(first)

        Assert.NotEqual(first, second)
        ' Splitting on a space keeps only the event word. The order shows two Connect pairs, then
        ' one Closing, Closed pair from the Disconnect.
        Assert.Equal({"Opening", "Opened", "Opening", "Opened", "Closing", "Closed"}, events.Select(Function(e) e.Split(" "c)(0)))
        Assert.All(events, Sub(e) Assert.Contains("ChannelApp", e))
        ' An empty name is expected to give Nothing rather than an exception. This comes after the
        ' event checks, so events from it are not checked.
        Assert.Null(wrapper.Connect(""))
        wrapper.Disconnect(second)
    End Sub

    <Fact>
    Public Sub AppNameComesFromTheTokenAndAnUnknownTokenIsAnError()
        Dim wrapper As New COMWrapper()
        Dim token As String = wrapper.Connect("NamedApp")
        Assert.Equal("NamedApp", wrapper.GetAppNameFromToken(token))
        wrapper.Disconnect(token)
        ' Once disconnected, the token is unknown and the call is expected to throw
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() wrapper.GetAppNameFromToken(token))
    End Sub

    <Fact>
    Public Sub ActiveClientsLeaveOutDisconnectedApps()
        Dim wrapper As New COMWrapper()
        Dim staying As String = wrapper.Connect("StayingApp")
        ' LeavingApp connects and disconnects before the list is read, so it must already be gone.
        wrapper.Disconnect(wrapper.Connect("LeavingApp"))
        Dim active As String() = wrapper.GetActiveClients(staying)
        ' Contains is used rather than an exact list, since the list of apps is shared by the
        ' whole process.
        Assert.Contains("StayingApp", active)
        Assert.DoesNotContain("LeavingApp", active)
        wrapper.Disconnect(staying)
    End Sub

    <Fact>
    Public Sub MessagesReachTheTargetOldestFirstAndOnce()
        Dim sender As New COMWrapper()
        Dim target As New COMWrapper()
        Dim arrived As New List(Of String)
        AddHandler target.MessageToClient, Sub(msg) arrived.Add(msg)
        Dim fromToken As String = sender.Connect("SenderApp")
        Dim toToken As String = target.Connect("TargetApp")

        sender.SendMessageToApp(fromToken, toToken, "first")
        sender.SendMessageToApp(fromToken, toToken, "second")
        ' Reading the queue is expected to empty it, which the last check confirms by expecting
        ' nothing on a second read.
        Dim queued As String() = target.GetMessagesForApp(toToken)

        Assert.Equal(2, queued.Length)
        ' Messages are expected oldest first. EndsWith allows a prefix, such as the sender's name,
        ' before the text.
        Assert.EndsWith("first", queued(0))
        Assert.EndsWith("second", queued(1))
        ' The handler is on the target wrapper only, so the same texts must have been raised
        ' there, in the same order.
        Assert.Equal(queued, arrived)
        Assert.Empty(target.GetMessagesForApp(toToken))
        sender.Disconnect(fromToken)
        target.Disconnect(toToken)
    End Sub

    <Fact>
    Public Sub PingIsAnsweredThroughMessageToClient()
        Dim wrapper As New COMWrapper()
        Dim replies As New List(Of String)
        AddHandler wrapper.MessageToClient, Sub(msg) replies.Add(msg)
        Dim token As String = wrapper.Connect("PingApp")
        wrapper.TestPing(token)
        ' Assert.Single fails unless exactly one reply arrived, and it returns that reply for the
        ' Contains check.
        Assert.Contains("PingApp", Assert.Single(replies))
        wrapper.Disconnect(token)
    End Sub

    <Fact>
    Public Sub LogLinesNameTheAppUntilCleared()
        Dim wrapper As New COMWrapper()
        Dim token As String = wrapper.Connect("LoggingApp")
        wrapper.LogApplicationMessage(token, "saved invoice 17")
        Assert.Contains(wrapper.GetLogs(token), Function(line) line.Contains("LoggingApp") AndAlso line.Contains("saved invoice 17"))
        wrapper.ClearLogs(token)
        ' Clearing is expected to empty the whole log, not only this app's lines.
        Assert.Empty(wrapper.GetLogs(token))
        wrapper.Disconnect(token)
    End Sub

    <Fact>
    Public Sub SocketInfoComesBackWithEveryFieldKeyServerAndUsersecEntry()
        Dim wrapper As New COMWrapper()
        Dim token As String = wrapper.Connect("SettingsApp")
        Dim info As COMObjects.GlobalSocketInfo = FullInfo()
        wrapper.SetGlobalSocketInfo(info)
        ' Reading back must give equal values in every property, array entries included.
        AssertSameProperties(info, wrapper.GetGlobalSocketInfo(token))
        wrapper.Disconnect(token)
    End Sub

    <Fact>
    Public Sub UserSecurityIsReadFromTheSettings()
        Dim wrapper As New COMWrapper()
        Dim token As String = wrapper.Connect("SecurityApp")
        wrapper.SetGlobalSocketInfo(FullInfo())
        ' The key lookup is expected to ignore case: "approver" finds the "Approver" entry with
        ' "N". An unknown key gives "" rather than Nothing or an error.
        Assert.Equal("N", wrapper.GetUsersec(token, "approver"))
        Assert.Equal("", wrapper.GetUsersec(token, "NoSuchKey"))
        ' True because FullInfo holds AttachmentSuperUser with "Y".
        Assert.True(wrapper.GetAttachmentSuperUser(token))
        Assert.Equal("/data/qcc", wrapper.GetTELTANORPathDataQCCUser(token))
        wrapper.Disconnect(token)
    End Sub

    <Fact>
    Public Sub CurrentVersionIsTheLibraryVersion()
        Dim library As Reflection.Assembly = GetType(qssnetwcfserviceswrapper.ServiceWrapper).Assembly
        ' The expected version is that of the assembly holding ServiceWrapper, not of the one
        ' holding COMWrapper.
        Assert.Equal(library.GetName().Version.ToString(), New COMWrapper().GetCurrentVersion())
    End Sub

    <Fact>
    Public Sub TestPropertyIsKeptByItsInstance()
        Dim wrapper As New COMWrapper()
        wrapper.TestProperty_03_15_2018_A = "kept"
        Assert.Equal("kept", wrapper.TestProperty_03_15_2018_A)
        ' The value belongs to one instance: a new wrapper starts with Nothing.
        Assert.Null(New COMWrapper().TestProperty_03_15_2018_A)
    End Sub

    <Fact>
    Public Sub DescriptionsNameSentinelsSessionVersionAndServers()
        Dim info As COMObjects.GlobalSocketInfo = FullInfo()
        Dim text As String = info.ToString()
        ' The description is expected to open with the sentinels, session and server version in
        ' this wording, include each server's line, and leave out the key strings.
        Assert.StartsWith("Start Sentinel: <STX> End Sentinel: <ETX> Session ID: S-42 Server Ver: 7.1", text)
        Assert.Contains("Platform: HP Server: GL01 IP: 127.0.0.1 Port: 7001", text)
        Assert.DoesNotContain("KS1", text)
        ' A ServerInfo built with no arguments prints each label followed by an empty value.
        Assert.Equal("Platform:  Server:  IP:  Port: ", New COMObjects.ServerInfo().ToString())
        info.ServerInfoTable = {Nothing}
        ' A table with one Nothing entry is expected to turn the whole description into an empty
        ' string, not just skip that entry.
        Assert.Equal("", info.ToString())
    End Sub

End Class
