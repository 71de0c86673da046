' Converts between the COM-facing types in this class and their MarshallerObjects counterparts
' used with the WCFServices library. The two GlobalSocketInfo functions copy every scalar property
' by name and rebuild each nested array (encryption keys, server table, usersec table) as a new
' array of new elements of the other side's type, so neither result shares an array with its
' input. MarshallLayout carries an attachment document type across by its numeric value. The two
' socket-info directions handle errors differently: ToWrapper lets them reach the caller, while
' FromWrapper skips each failing line and continues.
Partial Public Class COMObjects

#Region "Marshallers For the LorroZo.WCFServices Library"

    ''' <summary>
    ''' The return converts the enum by its underlying number, so AttachmentDocType.GL_JE (27) comes
    ''' out as the wrapper member numbered 27.
    ''' </summary>
    Friend Shared Function MarshallLayout(ByVal info As AttachmentDocType) As MarshallerObjects.AttachmentDocType
        On Error Resume Next

        Return info

    End Function

    Friend Shared Function MarshallSocketInfoToWrapper(ByVal info As GlobalSocketInfo) As MarshallerObjects.GlobalSocketInfo
        ' A failing copy, such as info being Nothing, raises an error to the caller, so no partly
        ' filled object reaches the service.
        Dim RetObject As New MarshallerObjects.GlobalSocketInfo

        With RetObject

            .EndSentinel = info.EndSentinel
            .KeyIndex1 = info.KeyIndex1
            .KeyIndex2 = info.KeyIndex2
            .KeyString1 = info.KeyString1
            .KeyString2 = info.KeyString2
            .KeyVersion = info.KeyVersion
            .NumKeys = info.NumKeys
            .TELTANORMode = info.TELTANORMode
            .SERVER_VERSION = info.SERVER_VERSION
            .SERVER_VERSION_INFO = info.SERVER_VERSION_INFO
            .SessionID = info.SessionID
            .StartSentinel = info.StartSentinel

            .ConnectionWaitTime = info.ConnectionWaitTime
            .KeepAliveTime = info.KeepAliveTime
            .EnableLogging = info.EnableLogging
            .ServerDataType = info.ServerDataType
            .TELTANORPathDataRoot = info.TELTANORPathDataRoot
            .TELTANORPathDataQCCUser = info.TELTANORPathDataQCCUser
            .Username = info.Username
            .ServerUsername = info.ServerUsername
            .UserDiNo = info.UserDiNo
            .UserYear = info.UserYear
            .UserSite = info.UserSite

            ' idx is the next free slot in the array being filled, and it is reset to 0 before
            ' each of the three tables.
            Dim idx As Integer = 0
            ' A Nothing source array leaves the target property unset rather than empty.
            If info.EncryptionKeys IsNot Nothing Then
                ' The upper bound is Length - 1, so there is exactly one slot per source element:
                ' a 3-element source gives slots 0 to 2, and an empty source gives tmpKeys(-1), an
                ' empty array.
                Dim tmpKeys(info.EncryptionKeys.Length - 1) As MarshallerObjects.EncryptionKey
                For Each key In info.EncryptionKeys
                    ' A Nothing element makes this line fail, and the error reaches the caller.
                    tmpKeys(idx) = New MarshallerObjects.EncryptionKey(key.KeyIdx, key.Key)
                    idx += 1
                Next
                .EncryptionKeys = tmpKeys
            End If

            idx = 0
            If info.ServerInfoTable IsNot Nothing Then
                Dim tmpServerInfo(info.ServerInfoTable.Length - 1) As MarshallerObjects.ServerInfo
                For Each si In info.ServerInfoTable
                    ' Each server entry is rebuilt through the four-argument constructor, which
                    ' copies the platform and name values along with the IP and port strings.
                    tmpServerInfo(idx) = New MarshallerObjects.ServerInfo(si.ServerType, si.ServerName, si.ServerIP, si.ServerPort)
                    idx += 1
                Next
                .ServerInfoTable = tmpServerInfo
            End If

            idx = 0
            If info.UsersecInfoTable IsNot Nothing Then
                Dim tmpUsersecInfo(info.UsersecInfoTable.Length - 1) As MarshallerObjects.UsersecInfo
                For Each usinf In info.UsersecInfoTable
                    tmpUsersecInfo(idx) = New MarshallerObjects.UsersecInfo(usinf.UsersecKey, usinf.UsersecValue)
                    idx += 1
                Next
                .UsersecInfoTable = tmpUsersecInfo
            End If

        End With

        Return RetObject

    End Function

    ''' <summary>
    ''' With On Error Resume Next, a line that raises an error is skipped and copying continues, so
    ''' a bad input can return a partly filled object instead of raising an error.
    ''' </summary>
    Friend Shared Function MarshallSocketInfoFromWrapper(ByVal info As MarshallerObjects.GlobalSocketInfo) As GlobalSocketInfo
        On Error Resume Next

        Dim RetObject As New GlobalSocketInfo

        With RetObject

            .EndSentinel = info.EndSentinel
            .KeyIndex1 = info.KeyIndex1
            .KeyIndex2 = info.KeyIndex2
            .KeyString1 = info.KeyString1
            .KeyString2 = info.KeyString2
            .KeyVersion = info.KeyVersion
            .NumKeys = info.NumKeys
            .TELTANORMode = info.TELTANORMode
            .SERVER_VERSION = info.SERVER_VERSION
            .SERVER_VERSION_INFO = info.SERVER_VERSION_INFO
            .SessionID = info.SessionID
            .StartSentinel = info.StartSentinel

            ' The wait time passes through its text form and Integer.TryParse. A value of 30
            ' arrives as 30, and if parsing fails the target is set to 0.
            Integer.TryParse(info.ConnectionWaitTime.ToString, .ConnectionWaitTime)
            .KeepAliveTime = info.KeepAliveTime
            .EnableLogging = info.EnableLogging
            .ServerDataType = info.ServerDataType
            .TELTANORPathDataRoot = info.TELTANORPathDataRoot
            .TELTANORPathDataQCCUser = info.TELTANORPathDataQCCUser
            .Username = info.Username
            .ServerUsername = info.ServerUsername
            .UserDiNo = info.UserDiNo
            .UserYear = info.UserYear
            .UserSite = info.UserSite

            Dim idx As Integer = 0
            If info.EncryptionKeys IsNot Nothing Then
                Dim tmpKeys(info.EncryptionKeys.Length - 1) As EncryptionKey
                For Each key In info.EncryptionKeys
                    tmpKeys(idx) = New EncryptionKey(key.KeyIdx, key.Key)
                    idx += 1
                Next
                .EncryptionKeys = tmpKeys
            End If

            idx = 0
            If info.ServerInfoTable IsNot Nothing Then
                Dim tmpServerInfo(info.ServerInfoTable.Length - 1) As ServerInfo
                For Each si In info.ServerInfoTable
                    tmpServerInfo(idx) = New ServerInfo(si.ServerType, si.ServerName, si.ServerIP, si.ServerPort)
                    idx += 1
                Next
                .ServerInfoTable = tmpServerInfo
            End If

            idx = 0
            If info.UsersecInfoTable IsNot Nothing Then
                Dim tmpUsersecInfo(info.UsersecInfoTable.Length - 1) As UsersecInfo
                For Each usinf In info.UsersecInfoTable
                    ' The wrapper's value is read from UsersecVal and placed in UsersecValue
                    ' through the two-argument constructor.
                    tmpUsersecInfo(idx) = New UsersecInfo(usinf.UsersecKey, usinf.UsersecVal)
                    idx += 1
                Next
                .UsersecInfoTable = tmpUsersecInfo
            End If

        End With

        Return RetObject

    End Function

#End Region

End Class
