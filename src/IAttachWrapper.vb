' Declares the COM contract that COMWrapper implements and COM clients call. InterfaceIsDual lets
' clients bind early through the vtable or late through IDispatch by the fixed DispIds.
Imports System.Runtime.InteropServices

''' <summary>
''' Vtable slots follow declaration order, not DispId. Reordering or inserting members breaks
''' early-bound clients, so new members belong at the end with the next unused DispId, 24.
''' </summary>
<ComVisible(True),
	InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("5ED3C171-35FC-44D3-B160-77D85BAE7039")>
Public Interface IAttachWrapper
	'System Tests
	<DispId(1)> Sub TestPing(ByVal appToken As String)
	''' <summary>
	''' Log calls take the same appToken argument as the other members. GetLogs returns the entries
	''' as a string array.
	''' </summary>
	<DispId(2)> Function GetLogs(ByVal appToken As String) As String()
	<DispId(3)> Sub ClearLogs(ByVal appToken As String)
	<DispId(4)> Sub LogApplicationMessage(ByVal appToken As String, ByVal msg As String)

	<DispId(5)> Function Connect(ByVal appName As String) As String
	<DispId(6)> Sub Disconnect(ByVal appToken As String)

	<DispId(7)> Sub SendMessageToApp(ByVal appTokenFrom As String, ByVal appTokenTo As String, ByVal msg As String)
       <DispId(8)> Function GetMessagesForApp(ByVal appToken As String) As String()
       <DispId(9)> Function GetActiveClients(ByVal appToken As String) As String()
	<DispId(10)> Function GetAppNameFromToken(ByVal appToken As String) As String
	<DispId(11)> Function GetAttachment(ByVal appTokenFrom As String, ByVal appID As COMObjects.AttachmentAppID, ByVal docType As COMObjects.AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Boolean


	<DispId(12)> Function TestInterface() As String
	''' <summary>
	''' Sets the global socket info in the wrapper object
	''' It also replaces the global info in the wrapper service
	''' </summary>
	<DispId(13)> Sub SetGlobalSocketInfo(ByVal info As COMObjects.GlobalSocketInfo)
	''' <summary>
	''' Returns the global socket info, that is collected in the 
	''' wrapper service object
	''' </summary>
	<DispId(14)> Function GetGlobalSocketInfo(ByVal appToken As String) As COMObjects.GlobalSocketInfo
	''' <summary>
	''' The default value is written into the type library, so COM callers may omit msg.
	''' </summary>
	<DispId(15)> Sub CreateSocket(ByVal appToken As String, ByVal serverType As COMObjects.ServerType, ByVal serverName As COMObjects.ServerNames, Optional ByVal msg As String = "")
	<DispId(16)> Function GetAttachmentSuperUser(ByVal appToken As String) As Boolean
	<DispId(17)> Function GetUsersec(ByVal appToken As String, ByVal usersecKey As String) As String
	<DispId(18)> Function GetTELTANORPathDataQCCUser(ByVal appToken As String) As String
	''' <summary>
	''' The DispId sets the late-bound identity, so placing this member after 18 changes only its
	''' vtable slot.
	''' </summary>
	<DispId(19)> Function DisplayAttachment(ByVal appTokenFrom As String, ByVal appID As COMObjects.AttachmentAppID, ByVal docType As COMObjects.AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String, ByVal attachmentIndex As Integer) As Boolean

	<DispId(20)> Function GetCurrentVersion() As String

	<DispId(21)> Function GetAttachmentsCount(ByVal appTokenFrom As String, ByVal appID As COMObjects.AttachmentAppID, ByVal docType As COMObjects.AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Integer
	<DispId(22)> Function TestWrapper(ByVal msg As String) As String

	''' <summary>
	''' Getter and setter share DispId 23 and differ only by invoke kind.
	''' </summary>
	<DispId(23)> Property TestProperty_03_15_2018_A As String
End Interface
