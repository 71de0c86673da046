' Holds session, key, server and user settings as a COM-visible set of properties that the
' marshallers copy to and from the service-side form. Three nested arrays hold the encryption
' keys, the server addresses and the usersec pairs. ToString gives a short summary line followed
' by one line per server.
Imports System.Runtime.InteropServices

Partial Public Class COMObjects


    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <Guid("20FD4A1E-E82B-43CC-9166-937C8F1BF850")>
    <ProgId("velrelio.GlobalSocketInfo")>
    Public Class GlobalSocketInfo

        Public Property StartSentinel As String
        Public Property EndSentinel As String
        Public Property SessionID As String
        Public Property KeyVersion As String
        Public Property NumKeys As Integer
        Public Property SERVER_VERSION As String
        Public Property SERVER_VERSION_INFO As String
        Public Property TELTANORMode As String
        Public Property KeyIndex1 As Integer
        Public Property KeyIndex2 As Integer

        Public Property EncryptionKeys() As EncryptionKey()

        ''' <summary>
        ''' These two start with non-empty defaults when the object is created, and the marshallers
        ''' overwrite them on every copy.
        ''' </summary>
        Public Property KeyString1 As String = "ABCDEFGH"
        Public Property KeyString2 As String = "HGFEDCBA"

        ''' <summary>
        ''' When copying from the wrapper, this value is parsed from text and becomes 0 if parsing
        ''' fails.
        ''' </summary>
        Public Property ConnectionWaitTime As Integer
        Public Property KeepAliveTime As Integer
        Public Property EnableLogging As Boolean

        Public Property ServerDataType As String
        Public Property TELTANORPathDataRoot As String
        Public Property TELTANORPathDataQCCUser As String
        Public Property Username As String
        Public Property ServerUsername As String
        Public Property UserDiNo As String
        Public Property UserYear As String
        Public Property UserSite As String

        Public Property ServerInfoTable() As ServerInfo()
        Public Property UsersecInfoTable() As UsersecInfo()


        ''' <summary>
        ''' Only four header fields and the server table are included; keys and user fields are left
        ''' out. str is assigned only after the whole text is built, so any exception returns
        ''' String.Empty rather than partial text. With no server table, the result is one line
        ''' ending in a newline.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim str As String = String.Empty

            Try
                Dim sb As New System.Text.StringBuilder
                With sb
                    .Append("Start Sentinel: " & StartSentinel)
                    .Append(" End Sentinel: " & EndSentinel)
                    .Append(" Session ID: " & SessionID)
                    .AppendLine(" Server Ver: " & SERVER_VERSION)


                    If ServerInfoTable IsNot Nothing Then
                        .AppendLine("Servers:")
                        ' A Nothing element in the table throws here, which makes the whole result
                        ' empty.
                        For Each si In ServerInfoTable
                            .AppendLine(si.ToString)
                        Next
                    End If

                End With

                str = sb.ToString

            Catch ex As Exception

            End Try

            Return str
        End Function

    End Class
End Class
