' Stand-in for ServiceWrapper, the client of the LorroZo WCF services, and for the service behind it,
' which no registry serves. The service's work is done in process, and its state (connected apps,
' their messages, the log, the global socket info) is shared by every ServiceWrapper of the process,
' as one service serves all its clients.
Namespace qssnetwcfserviceswrapper

    ''' <summary>
    ''' Runs the service's work inside the process, with Shared state for connected apps, the log
    ''' and the socket info. ConnectCOM registers an app under a new GUID token, and every call that
    ''' takes a token checks it first, throwing ArgumentException for a null or unknown one.
    ''' SetGlobalSocketInfo has to run before the user-security, socket and attachment calls, which
    ''' otherwise throw InvalidOperationException. A message sent to an app is queued for
    ''' GetMessagesForApp and is also raised as MessageToClient on the wrapper that connected the
    ''' target app. CreateSocket sends Latin-1 text framed by the sentinels, and a background thread
    ''' raises NotifySocketDataReceived for each complete frame while keeping any partial frame
    ''' until its end sentinel arrives. Attachments are read from folders under TELTANORPathDataRoot
    ''' and copied into TELTANORPathDataQCCUser, replacing files of the same name, and displaying
    ''' one only adds a log entry.
    ''' </summary>
    Public Class ServiceWrapper

        Public Event MessageToClient(ByVal msg As String)
        Public Event NotifySocketConnected(ByVal appToken As String, ByVal socketHandle As String)
        Public Event NotifySocketDataReceived(ByVal handle As String, ByVal packet As String)
        Public Event ChannelOpening As EventHandler
        Public Event ChannelOpened As EventHandler
        Public Event ChannelClosing As EventHandler
        Public Event ChannelClosed As EventHandler

        Private Class ConnectedApp
            Public Name As String
            Public Wrapper As ServiceWrapper
            Public Messages As New Queue(Of String)
        End Class

        Private Shared ReadOnly Apps As New Dictionary(Of String, ConnectedApp)
        Private Shared ReadOnly Log As New List(Of String)
        Private Shared SocketInfo As GlobalSocketInfo

        Private Shared Function AppOf(ByVal appToken As String) As ConnectedApp
            Dim app As ConnectedApp = Nothing
            If appToken Is Nothing OrElse Not Apps.TryGetValue(appToken, app) Then
                Throw New ArgumentException("The service knows no app with the token '" & appToken & "'.")
            End If
            Return app
        End Function

        Private Shared Sub AddLog(ByVal appName As String, ByVal text As String)
            Log.Add(DateTime.Now.ToString("s") & " " & appName & ": " & text)
        End Sub

        Public Function ConnectCOM(ByVal appName As String) As String
            If String.IsNullOrEmpty(appName) Then Throw New ArgumentException("An app name is required to connect.")
            Dim channel As String = "Channel of " & appName
            RaiseEvent ChannelOpening(channel, EventArgs.Empty)
            Dim token As String = Guid.NewGuid().ToString()
            Apps.Add(token, New ConnectedApp With {.Name = appName, .Wrapper = Me})
            AddLog(appName, "connected")
            RaiseEvent ChannelOpened(channel, EventArgs.Empty)
            Return token
        End Function

        Public Sub Disconnect(ByVal appToken As String)
            Dim app As ConnectedApp = AppOf(appToken)
            Dim channel As String = "Channel of " & app.Name
            RaiseEvent ChannelClosing(channel, EventArgs.Empty)
            Apps.Remove(appToken)
            AddLog(app.Name, "disconnected")
            RaiseEvent ChannelClosed(channel, EventArgs.Empty)
        End Sub

        Public Function GetAppNameFromToken(ByVal appToken As String) As String
            Return AppOf(appToken).Name
        End Function

        Public Function GetActiveClients(ByVal appToken As String) As String()
            AppOf(appToken)
            Return Apps.Values.Select(Function(app) app.Name).ToArray()
        End Function

        Public Sub SendMessageToApp(ByVal appTokenFrom As String, ByVal appTokenTo As String, ByVal msg As String)
            Dim sender As ConnectedApp = AppOf(appTokenFrom)
            Dim target As ConnectedApp = AppOf(appTokenTo)
            Dim text As String = sender.Name & ": " & msg
            target.Messages.Enqueue(text)
            AddLog(sender.Name, "message to " & target.Name)
            target.Wrapper.Tell(text)
        End Sub

        Private Sub Tell(ByVal msg As String)
            RaiseEvent MessageToClient(msg)
        End Sub

        Public Function GetMessagesForApp(ByVal appToken As String) As String()
            Dim app As ConnectedApp = AppOf(appToken)
            Dim messages As String() = app.Messages.ToArray()
            app.Messages.Clear()
            Return messages
        End Function

        Public Sub TestPing(ByVal appToken As String)
            Tell("Ping reply from the service to " & AppOf(appToken).Name)
        End Sub

        Public Sub LogApplicationMessage(ByVal appToken As String, ByVal msg As String)
            AddLog(AppOf(appToken).Name, msg)
        End Sub

        Public Function GetLogs(ByVal appToken As String) As String()
            AppOf(appToken)
            Return Log.ToArray()
        End Function

        Public Sub ClearLogs(ByVal appToken As String)
            AppOf(appToken)
            Log.Clear()
        End Sub

        Public Sub SetGlobalSocketInfo(ByVal info As GlobalSocketInfo)
            SocketInfo = info
        End Sub

        Public Function GetGlobalSocketInfo(ByVal appToken As String) As GlobalSocketInfo
            AppOf(appToken)
            Return SocketInfo
        End Function

        Private Shared Function InfoFor(ByVal appToken As String) As GlobalSocketInfo
            AppOf(appToken)
            If SocketInfo Is Nothing Then Throw New InvalidOperationException("No global socket info has been set.")
            Return SocketInfo
        End Function

        Public Function GetUsersec(ByVal appToken As String, ByVal usersecKey As String) As String
            Dim entry As UsersecInfo = InfoFor(appToken).UsersecInfoTable?.FirstOrDefault(Function(us) String.Equals(us.UsersecKey, usersecKey, StringComparison.OrdinalIgnoreCase))
            Return If(entry?.UsersecVal, String.Empty)
        End Function

        Public Function GetAttachmentSuperUser(ByVal appToken As String) As Boolean
            Return GetUsersec(appToken, "AttachmentSuperUser") = "Y"
        End Function

        Public Function GetTELTANORPathDataQCCUser(ByVal appToken As String) As String
            Return InfoFor(appToken).TELTANORPathDataQCCUser
        End Function

        Public Function GetCurrentVersion() As String
            Return GetType(ServiceWrapper).Assembly.GetName().Version.ToString()
        End Function

        Public Function TestWrapper(ByVal msg As String) As String
            Return "Wrapper replied: " & msg
        End Function

        ''' <summary>
        ''' Finds the server of that type and name in the ServerInfoTable, connects to it, sends msg
        ''' framed by the sentinels, and reads the packets it sends back on a background thread.
        ''' </summary>
        Public Sub CreateSocket(ByVal appToken As String, ByVal serverType As Integer, ByVal serverName As Integer, ByVal msg As String)
            Dim info As GlobalSocketInfo = InfoFor(appToken)
            If String.IsNullOrEmpty(info.StartSentinel) OrElse String.IsNullOrEmpty(info.EndSentinel) Then
                Throw New InvalidOperationException("The global socket info has no sentinels.")
            End If
            Dim server As ServerInfo = info.ServerInfoTable?.FirstOrDefault(Function(si) si.ServerType = serverType AndAlso si.ServerName = serverName)
            If server Is Nothing Then Throw New ArgumentException("The ServerInfoTable has no server of type " & serverType & " named " & serverName & ".")

            Dim client As New TcpClient(server.ServerIP, CInt(server.ServerPort))
            Dim handle As String = client.Client.Handle.ToString()
            RaiseEvent NotifySocketConnected(appToken, handle)
            If Not String.IsNullOrEmpty(msg) Then
                Dim bytes As Byte() = Text.Encoding.Latin1.GetBytes(info.StartSentinel & msg & info.EndSentinel)
                client.GetStream().Write(bytes, 0, bytes.Length)
            End If
            Dim reader As New Threading.Thread(Sub() ReadPackets(client, handle, info.StartSentinel, info.EndSentinel))
            reader.IsBackground = True
            reader.Start()
        End Sub

        Private Sub ReadPackets(ByVal client As TcpClient, ByVal handle As String, ByVal startSentinel As String, ByVal endSentinel As String)
            Dim received As String = String.Empty
            Dim buffer(4095) As Byte
            Using client
                Try
                    Do
                        Dim count As Integer = client.GetStream().Read(buffer, 0, buffer.Length)
                        If count = 0 Then Exit Do
                        received &= Text.Encoding.Latin1.GetString(buffer, 0, count)
                        Do
                            Dim first As Integer = received.IndexOf(startSentinel, StringComparison.Ordinal)
                            If first < 0 Then Exit Do
                            first += startSentinel.Length
                            Dim last As Integer = received.IndexOf(endSentinel, first, StringComparison.Ordinal)
                            If last < 0 Then Exit Do
                            RaiseEvent NotifySocketDataReceived(handle, received.Substring(first, last - first))
                            received = received.Substring(last + endSentinel.Length)
                        Loop
                    Loop
                Catch ex As IOException
                    ' The server reset the connection: reading ends as when it closes.
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' A document's attachments are the files in
        ''' TELTANORPathDataRoot/appID/docType/FY/dist/key, in file-name order; GetAllForAppID
        ''' takes them under every doc type of the app.
        ''' </summary>
        Private Shared Function AttachmentFiles(ByVal appToken As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As String()
            Dim info As GlobalSocketInfo = InfoFor(appToken)
            Dim docTypes As String() = If(docType = AttachmentDocType.GetAllForAppID, [Enum].GetNames(GetType(AttachmentDocType)), {docType.ToString()})
            Dim files As New List(Of String)
            For Each docTypeName In docTypes
                Dim folder As String = Path.Combine(info.TELTANORPathDataRoot, appID.ToString(), docTypeName, FY, dist, key)
                If Directory.Exists(folder) Then files.AddRange(Directory.GetFiles(folder).OrderBy(Function(file) file, StringComparer.Ordinal))
            Next
            Return files.ToArray()
        End Function

        Private Shared Function CopyToUser(ByVal appToken As String, ByVal file As String) As String
            Dim folder As String = InfoFor(appToken).TELTANORPathDataQCCUser
            Directory.CreateDirectory(folder)
            Dim copy As String = Path.Combine(folder, Path.GetFileName(file))
            System.IO.File.Copy(file, copy, True)
            Return copy
        End Function

        Public Function GetAttachmentsCount(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Integer
            Return AttachmentFiles(appTokenFrom, appID, docType, key, dist, FY).Length
        End Function

        Public Function GetAttachment(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Boolean
            Dim files As String() = AttachmentFiles(appTokenFrom, appID, docType, key, dist, FY)
            For Each file In files
                CopyToUser(appTokenFrom, file)
            Next
            Return files.Length > 0
        End Function

        Public Function DisplayAttachment(ByVal appTokenFrom As String, ByVal appID As AttachmentAppID, ByVal docType As AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String, ByVal attachmentIndex As Integer) As Boolean
            Dim files As String() = AttachmentFiles(appTokenFrom, appID, docType, key, dist, FY)
            If attachmentIndex < 0 OrElse attachmentIndex >= files.Length Then Return False
            ShowInViewer(AppOf(appTokenFrom).Name, CopyToUser(appTokenFrom, files(attachmentIndex)))
            Return True
        End Function

        ''' <summary>
        ''' Stand-in for the attachment viewer, a host program that is not rebuilt: it logs what it shows.
        ''' </summary>
        Private Shared Sub ShowInViewer(ByVal appName As String, ByVal file As String)
            AddLog(appName, "Displayed " & file)
        End Sub

    End Class

End Namespace
