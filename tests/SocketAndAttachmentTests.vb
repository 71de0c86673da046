''' <summary>
''' Checks the wrapper's socket and attachment calls against real local resources: a loopback
''' listener plays the server named in the settings, and a temporary folder tree plays the
''' attachment store and the user folder. The socket test connects, sets the settings and opens the
''' socket. It then checks both the framed text the server reads and the packets that come back
''' through NotifySocketDataReceived. The attachment tests write three stored files in the
''' constructor, run against them, and remove the tree and the connection in Dispose.
''' </summary>
Public Class SocketTests

    <Fact>
    Public Sub CreateSocketTalksToTheServerOfTheSettings()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint to build
        ' the settings.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim info As COMObjects.GlobalSocketInfo = WrapperJobsTests.FullInfo()
        info.ServerInfoTable = {New COMObjects.ServerInfo(COMObjects.ServerType.Linux, COMObjects.ServerNames.AR01, "127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port.ToString())}
        Dim wrapper As New COMWrapper()
        Dim connectedHandle As String = Nothing
        ' Packets are raised on another thread, so a BlockingCollection lets the test wait for
        ' them with a time limit.
        Dim packets As New Concurrent.BlockingCollection(Of String)
        AddHandler wrapper.NotifySocketConnected, Sub(appToken, socketHandle) connectedHandle = socketHandle
        AddHandler wrapper.NotifySocketDataReceived, Sub(handle, packet) packets.Add(handle & " " & packet)
        Dim token As String = wrapper.Connect("SocketApp")
        wrapper.SetGlobalSocketInfo(info)

        ' CreateSocket is called before AcceptTcpClient without blocking, because the started
        ' listener completes the connect into its backlog.
        wrapper.CreateSocket(token, COMObjects.ServerType.Linux, COMObjects.ServerNames.AR01, "LOGIN jdoe")
        Using server As TcpClient = listener.AcceptTcpClient()
            ' The buffer is exactly the byte count of the expected frame, so ReadExactly waits
            ' until the whole frame has arrived.
            Dim framed(Text.Encoding.ASCII.GetByteCount("<STX>LOGIN jdoe<ETX>") - 1) As Byte
            server.GetStream().ReadExactly(framed)
            Assert.Equal("<STX>LOGIN jdoe<ETX>", Text.Encoding.ASCII.GetString(framed))
            ' Two frames in one write are expected to come out as two packets, OK then READY, in
            ' that order.
            server.GetStream().Write(Text.Encoding.ASCII.GetBytes("<STX>OK<ETX><STX>READY<ETX>"))
        End Using
        listener.Stop()

        Dim first As String = Nothing, second As String = Nothing
        ' Each TryTake waits up to 5000 ms and gives False on timeout, so a missing packet fails
        ' the test instead of hanging it.
        Assert.True(packets.TryTake(first, 5000) AndAlso packets.TryTake(second, 5000))
        ' The handle in each packet is expected to be the same one given by NotifySocketConnected.
        Assert.Equal(connectedHandle & " OK", first)
        Assert.Equal(connectedHandle & " READY", second)
        ' The table holds only Linux AR01, so HP AR01 finds no server and ArgumentException is
        ' expected.
        Assert.Throws(Of ArgumentException)(Sub() wrapper.CreateSocket(token, COMObjects.ServerType.HP, COMObjects.ServerNames.AR01))
        wrapper.Disconnect(token)
    End Sub

End Class

Public Class AttachmentTests
    Implements IDisposable

    Private Const AP As COMObjects.AttachmentAppID = COMObjects.AttachmentAppID.AccountsPayable
    Private Const Requisition As COMObjects.AttachmentDocType = COMObjects.AttachmentDocType.APY_Requisition
    ''' <summary>
    ''' A fresh GUID folder under the temp path keeps each test's files apart, since xUnit builds a
    ''' new instance, and so runs the constructor and Dispose, around each test.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly userFolder As String = Path.Combine(root, "user")
    Private ReadOnly wrapper As New COMWrapper()
    Private ReadOnly token As String

    ''' <summary>
    ''' Document REQ-1 of district 07, FY 2026, has b.pdf and a.pdf as a requisition and c.txt as a payment.
    ''' </summary>
    Public Sub New()
        ' Stored paths run doc type, FY, district, key under AccountsPayable. b.pdf is written
        ' before a.pdf, yet index 1 below is expected to be b.pdf, the second by name.
        For Each file In {"APY_Requisition/2026/07/REQ-1/b.pdf", "APY_Requisition/2026/07/REQ-1/a.pdf", "APY_Payment/2026/07/REQ-1/c.txt"}
            Dim stored As String = Path.Combine(root, "store", "AccountsPayable", file)
            Directory.CreateDirectory(Path.GetDirectoryName(stored))
            System.IO.File.WriteAllText(stored, file)
        Next
        Dim info As COMObjects.GlobalSocketInfo = WrapperJobsTests.FullInfo()
        info.TELTANORPathDataRoot = Path.Combine(root, "store")
        info.TELTANORPathDataQCCUser = userFolder
        token = wrapper.Connect("AttachmentApp")
        wrapper.SetGlobalSocketInfo(info)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        wrapper.Disconnect(token)
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub CountIsTheDocumentsFilesOfOneOrEveryDocType()
        ' Requisition holds a.pdf and b.pdf, giving 2. GetAllForAppID adds c.txt from APY_Payment,
        ' giving 3. REQ-2 has no folder at all, giving 0.
        Assert.Equal(2, wrapper.GetAttachmentsCount(token, AP, Requisition, "REQ-1", "07", "2026"))
        Assert.Equal(3, wrapper.GetAttachmentsCount(token, AP, COMObjects.AttachmentDocType.GetAllForAppID, "REQ-1", "07", "2026"))
        Assert.Equal(0, wrapper.GetAttachmentsCount(token, AP, Requisition, "REQ-2", "07", "2026"))
    End Sub

    <Fact>
    Public Sub GetAttachmentCopiesThemToTheUserFolder()
        Assert.True(wrapper.GetAttachment(token, AP, Requisition, "REQ-1", "07", "2026"))
        ' Names are sorted before comparing, so the order in which GetFiles lists the copies does
        ' not matter.
        Assert.Equal({"a.pdf", "b.pdf"}, Directory.GetFiles(userFolder).Select(Function(file) Path.GetFileName(file)).OrderBy(Function(name) name))
        ' A document with no files is expected to give False rather than throw.
        Assert.False(wrapper.GetAttachment(token, AP, Requisition, "REQ-2", "07", "2026"))
    End Sub

    <Fact>
    Public Sub DisplayAttachmentShowsTheOneAtTheIndex()
        ' The index is zero-based: 0 is a.pdf and 1 is b.pdf, while 2 is past the two files and
        ' gives False.
        Assert.True(wrapper.DisplayAttachment(token, AP, Requisition, "REQ-1", "07", "2026", 1))
        ' The log line is expected to name the copy in the user folder, not the stored file.
        Assert.Contains(wrapper.GetLogs(token), Function(line) line.EndsWith("Displayed " & Path.Combine(userFolder, "b.pdf")))
        Assert.False(wrapper.DisplayAttachment(token, AP, Requisition, "REQ-1", "07", "2026", 2))
    End Sub

End Class
