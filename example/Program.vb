' Does a COM client's part: creates the wrapper's classes, handles its events and calls its members.
Module Program

    Private WithEvents Orders As COMWrapper
    Private WithEvents Ledger As COMWrapper

    ''' <summary>
    ''' Handles attaches this handler whenever Main assigns a wrapper to the WithEvents field
    ''' Ledger, and detaches it if that field is set to another object.
    ''' </summary>
    Private Sub Ledger_MessageToClient(ByVal Message As String) Handles Ledger.MessageToClient
        Console.WriteLine("Ledger got: " & Message)
    End Sub

    Sub Main()
        Orders = New COMWrapper()
        Ledger = New COMWrapper()
        ' Each Connect gives a token that later calls pass back to name the app they act for, so
        ' each wrapper's token must be kept until its Disconnect.
        Dim ordersToken As String = Orders.Connect("Orders")
        Dim ledgerToken As String = Ledger.Connect("Ledger")

        Orders.SendMessageToApp(ordersToken, ledgerToken, "Invoice 17 is posted")
        ' String.Join puts " | " between queued messages; an empty result prints nothing after the
        ' colon.
        Console.WriteLine("Queued for Ledger: " & String.Join(" | ", Ledger.GetMessagesForApp(ledgerToken)))

        Dim info As New COMObjects.GlobalSocketInfo With {
            .StartSentinel = "<STX>", .EndSentinel = "<ETX>", .SessionID = "S-1", .SERVER_VERSION = "7.1",
            .ServerInfoTable = {New COMObjects.ServerInfo(COMObjects.ServerType.Linux, COMObjects.ServerNames.GL01, "127.0.0.1", "7001")},
            .UsersecInfoTable = {New COMObjects.UsersecInfo("AttachmentSuperUser", "Y")}}
        ' The settings must be set before the reads below, which take their values from them.
        Orders.SetGlobalSocketInfo(info)
        Console.WriteLine("Usersec AttachmentSuperUser: " & Orders.GetUsersec(ordersToken, "AttachmentSuperUser"))
        Console.Write("Settings: " & Orders.GetGlobalSocketInfo(ordersToken).ToString())

        Console.WriteLine("Log:")
        For Each line In Orders.GetLogs(ordersToken)
            Console.WriteLine("  " & line)
        Next

        Orders.Disconnect(ordersToken)
        Ledger.Disconnect(ledgerToken)
    End Sub

End Module
