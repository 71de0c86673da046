Public Class SocketTests

    <Fact>
    Public Sub CreateSocketTalksToTheServerOfTheSettings()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim info As COMObjects.GlobalSocketInfo = WrapperJobsTests.FullInfo()
        info.ServerInfoTable = {New COMObjects.ServerInfo(COMObjects.ServerType.Linux, COMObjects.ServerNames.AR01, "127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port.ToString())}
        Dim wrapper As New COMWrapper()
        Dim connectedHandle As String = Nothing
        Dim packets As New Concurrent.BlockingCollection(Of String)
        AddHandler wrapper.NotifySocketConnected, Sub(appToken, socketHandle) connectedHandle = socketHandle
        AddHandler wrapper.NotifySocketDataReceived, Sub(handle, packet) packets.Add(handle & " " & packet)
        Dim token As String = wrapper.Connect("SocketApp")
        wrapper.SetGlobalSocketInfo(info)

        wrapper.CreateSocket(token, COMObjects.ServerType.Linux, COMObjects.ServerNames.AR01, "LOGIN jdoe")
        Using server As TcpClient = listener.AcceptTcpClient()
            Dim framed(Text.Encoding.ASCII.GetByteCount("<STX>LOGIN jdoe<ETX>") - 1) As Byte
            server.GetStream().ReadExactly(framed)
            Assert.Equal("<STX>LOGIN jdoe<ETX>", Text.Encoding.ASCII.GetString(framed))
            server.GetStream().Write(Text.Encoding.ASCII.GetBytes("<STX>OK<ETX><STX>READY<ETX>"))
        End Using
        listener.Stop()

        Dim first As String = Nothing, second As String = Nothing
        Assert.True(packets.TryTake(first, 5000) AndAlso packets.TryTake(second, 5000))
        Assert.NotNull(connectedHandle)
        Assert.Equal(connectedHandle & " OK", first)
        Assert.Equal(connectedHandle & " READY", second)
        Assert.Throws(Of ArgumentException)(Sub() wrapper.CreateSocket(token, COMObjects.ServerType.HP, COMObjects.ServerNames.AR01))
        wrapper.Disconnect(token)
    End Sub

End Class
