' Describes one server by platform, name, IP and port. ToString gives the one-line description
' that GlobalSocketInfo.ToString lists for each server.
Imports System.Runtime.InteropServices
Imports LorroZo.WCFServices

Partial Public Class COMObjects


    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <Guid("2EE4AD8B-B803-4DCB-9BE3-E25373DD1A76")>
    <ProgId("velrelio.ServerInfo")>
    Public Class ServerInfo

        Public Property ServerType As ServerType

        Public Property ServerName As ServerNames
        Public Property ServerIP As String
        Public Property ServerPort As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The parameters differ from the properties only by case, and VB ignores case, so Me. is
        ''' needed to assign the properties.
        ''' </summary>
        Public Sub New(serverType As ServerType, serverName As ServerNames, ip As String, port As String)

            Me.ServerType = serverType
            Me.ServerName = serverName
            Me.ServerIP = ip
            Me.ServerPort = port

        End Sub

        Public Overrides Function ToString() As String
            On Error Resume Next

            Dim sb As New System.Text.StringBuilder
            With sb
                ' Enum.GetName returns Nothing for an unnamed value such as 0, which concatenates
                ' as empty and leaves "Platform: " with nothing after it.
                .Append("Platform: " & System.Enum.GetName(GetType(ServerType), Me.ServerType))
                .Append(" Server: " & System.Enum.GetName(GetType(ServerNames), Me.ServerName))
                .Append(" IP: " & Me.ServerIP)
                .Append(" Port: " & Me.ServerPort)
            End With

            Return sb.ToString
        End Function

    End Class
End Class
