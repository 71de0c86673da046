' Exposes a .NET ServiceWrapper to COM clients. Each IAttachWrapper call is passed straight to the
' one ServiceWrapper held in conNET, and that object's events are raised again as this class's own
' events, so COM sinks on ICOMCallback receive them. The constructor creates conNET before
' attaching the handlers, so callbacks work as soon as a COM client creates the object. Only
' socket-info arguments are converted on the way through, using the COMObjects helpers. Channel
' events reach COM sinks as the sender's ToString text only.
Imports qssnetwcfserviceswrapper
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterface None hides the class's own members, so COM clients see IAttachWrapper as the
''' default interface. ComSourceInterfaces makes ICOMCallback the outgoing event interface. COM
''' pairs each event here with the ICOMCallback method of the same name, so renaming either side
''' breaks that callback.
''' </summary>
<Guid("7106A677-9A4B-4754-9ED3-F7B9034F7E40"), ComSourceInterfaces(GetType(LorroZo.WCFServices.Wrappers.ICOMCallback)), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(LorroZo.WCFServices.Wrappers.IAttachWrapper)), ProgId("velrelio.COMWrapper")>  _
Public Class COMWrapper
	Implements IAttachWrapper


	''' <summary>
	''' The delegates are kept out of the type library, so COM clients see only the ICOMCallback
	''' methods. Each delegate's parameter list matches its method there.
	''' </summary>
	<ComVisible(False)>
	Public Delegate Sub onMessageToClient(ByVal Message As String)
	Public Event MessageToClient As onMessageToClient
	<ComVisible(False)>
	Public Delegate Sub onNotifySocketConnected(ByVal appToken As String, ByVal socketHandle As String)
	Public Event NotifySocketConnected As onNotifySocketConnected
	<ComVisible(False)>
	Public Delegate Sub onNotifySocketDataReceived(ByVal handle As String, ByVal packet As String)
	Public Event NotifySocketDataReceived As onNotifySocketDataReceived
	<ComVisible(False)>
	Public Delegate Sub onChannelClosing(ByVal channelInfo As String)
	Public Event ChannelClosing As onChannelClosing
	<ComVisible(False)>
	Public Delegate Sub onChannelClosed(ByVal channelInfo As String)
	Public Event ChannelClosed As onChannelClosed
	<ComVisible(False)>
	Public Delegate Sub onChannelOpening(ByVal channelInfo As String)
	Public Event ChannelOpening As onChannelOpening
	<ComVisible(False)>
	Public Delegate Sub onChannelOpened(ByVal channelInfo As String)
	Public Event ChannelOpened As onChannelOpened

	''' <summary>
	''' Every call and every event for this COM object goes through this single ServiceWrapper
	''' instance.
	''' </summary>
	Private WithEvents conNET As ServiceWrapper

	''' <summary>
	''' COM activation needs a public parameterless constructor. conNET must be created first,
	''' because AddHandler on a Nothing conNET would throw.
	''' </summary>
	Public Sub New()
		conNET = New ServiceWrapper()
		HookupCallbackDelegates()
	End Sub

	''' <summary>
	''' Links all seven ServiceWrapper events to relay methods. RaiseEvent in a relay does nothing
	''' when no sink is subscribed, so events that arrive before a COM client connects are dropped.
	''' </summary>
	Private Sub HookupCallbackDelegates()
		AddHandler conNET.MessageToClient, AddressOf raiseMessageToClient
		AddHandler conNET.NotifySocketConnected, AddressOf raiseNotifySocketConnected
		AddHandler conNET.NotifySocketDataReceived, AddressOf raiseNotifySocketDataReceived

		AddHandler conNET.ChannelClosing, AddressOf raiseChannelClosing
		AddHandler conNET.ChannelClosed, AddressOf raiseChannelClosed
		AddHandler conNET.ChannelOpening, AddressOf raiseChannelOpening
		AddHandler conNET.ChannelOpened, AddressOf raiseChannelOpened
	End Sub

	Private Sub raiseMessageToClient(ByVal msg As String)
		RaiseEvent MessageToClient(msg)
	End Sub
	Private Sub raiseNotifySocketConnected(ByVal appToken As String, ByVal socketHandle As String)
		RaiseEvent NotifySocketConnected(appToken, socketHandle)
	End Sub
	Private Sub raiseNotifySocketDataReceived(ByVal handle As String, ByVal packet As String)
		RaiseEvent NotifySocketDataReceived(handle, packet)
	End Sub

	''' <summary>
	''' Channel events arrive with an Object sender and EventArgs, which COM sinks cannot use. This
	''' relay and the three below forward only sender.ToString() and drop the EventArgs.
	''' </summary>
	Private Sub raiseChannelClosing(ByVal sender As Object, ByVal e As System.EventArgs)
		RaiseEvent ChannelClosing(sender.ToString())
	End Sub

	Private Sub raiseChannelClosed(ByVal sender As Object, ByVal e As System.EventArgs)
		RaiseEvent ChannelClosed(sender.ToString())
	End Sub
	Private Sub raiseChannelOpening(ByVal sender As Object, ByVal e As System.EventArgs)
		RaiseEvent ChannelOpening(sender.ToString())
	End Sub
	Private Sub raiseChannelOpened(ByVal sender As Object, ByVal e As System.EventArgs)
		RaiseEvent ChannelOpened(sender.ToString())
	End Sub

	Public Sub TestPing(ByVal appToken As String) Implements IAttachWrapper.TestPing
		conNET.TestPing(appToken)
	End Sub

	Public Function GetLogs(ByVal appToken As String) As String() Implements IAttachWrapper.GetLogs
		Return conNET.GetLogs(appToken)
	End Function

	Public Sub ClearLogs(ByVal appToken As String) Implements IAttachWrapper.ClearLogs
		conNET.ClearLogs(appToken)
	End Sub

	Public Sub LogApplicationMessage(ByVal appToken As String, ByVal msg As String) Implements IAttachWrapper.LogApplicationMessage
		conNET.LogApplicationMessage(appToken, msg)
	End Sub

	''' <summary>
	''' With On Error Resume Next, an exception from ConnectCOM is swallowed and control falls
	''' through to End Function. The COM caller then gets Nothing instead of a token, and no error
	''' is raised.
	''' </summary>
	Public Function Connect(ByVal appName As String) As String Implements IAttachWrapper.Connect
		On Error Resume Next

		Return conNET.ConnectCOM(appName)
	End Function

	Public Sub Disconnect(ByVal appToken As String) Implements IAttachWrapper.Disconnect
		conNET.Disconnect(appToken)
	End Sub

	Public Sub SendMessageToApp(ByVal appTokenFrom As String, ByVal appTokenTo As String, ByVal msg As String) Implements IAttachWrapper.SendMessageToApp
		conNET.SendMessageToApp(appTokenFrom, appTokenTo, msg)
	End Sub

	Public Function GetMessagesForApp(ByVal appToken As String) As String() Implements IAttachWrapper.GetMessagesForApp
		Return conNET.GetMessagesForApp(appToken)
	End Function

	Public Function GetActiveClients(ByVal appToken As String) As String() Implements IAttachWrapper.GetActiveClients
		Return conNET.GetActiveClients(appToken)
	End Function

	Public Function GetAppNameFromToken(ByVal appToken As String) As String Implements IAttachWrapper.GetAppNameFromToken
		Return conNET.GetAppNameFromToken(appToken)
	End Function

	''' <summary>
	''' The document is picked out by the same six values that DisplayAttachment and
	''' GetAttachmentsCount take. DisplayAttachment also takes an index.
	''' </summary>
	Public Function GetAttachment(ByVal appTokenFrom As String, ByVal appID As COMObjects.AttachmentAppID, ByVal docType As COMObjects.AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Boolean Implements IAttachWrapper.GetAttachment
		Return conNET.GetAttachment(appTokenFrom, appID, docType, key, dist, FY)
	End Function

	Public Function DisplayAttachment(ByVal appTokenFrom As String, ByVal appID As COMObjects.AttachmentAppID, ByVal docType As COMObjects.AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String, ByVal attachmentIndex As Integer) As Boolean Implements IAttachWrapper.DisplayAttachment
		Return conNET.DisplayAttachment(appTokenFrom, appID, docType, key, dist, FY, attachmentIndex)
	End Function

	''' <summary>
	''' The COM-side GlobalSocketInfo is converted to the ServiceWrapper's own type before the call.
	''' GetGlobalSocketInfo below converts the returned value back.
	''' </summary>
	Public Sub SetGlobalSocketInfo(ByVal info As COMObjects.GlobalSocketInfo) Implements IAttachWrapper.SetGlobalSocketInfo
		conNET.SetGlobalSocketInfo(COMObjects.MarshallSocketInfoToWrapper(info))
	End Sub

	Public Function GetGlobalSocketInfo(ByVal appToken As String) As COMObjects.GlobalSocketInfo Implements IAttachWrapper.GetGlobalSocketInfo
		Return COMObjects.MarshallSocketInfoFromWrapper(conNET.GetGlobalSocketInfo(appToken))
	End Function

	''' <summary>
	''' Returns without touching conNET, so a reply shows that only the COM binding works. The time
	''' uses the current culture's short format.
	''' </summary>
	Public Function TestInterface() As String Implements IAttachWrapper.TestInterface
		Return "Interface OK - " & DateTime.Now.ToShortTimeString()
	End Function

	''' <summary>
	''' Because msg defaults to an empty string, COM callers may leave it out. The enums pass
	''' through unconverted.
	''' </summary>
	Public Sub CreateSocket(ByVal appToken As String, ByVal serverType As COMObjects.ServerType, ByVal serverName As COMObjects.ServerNames, Optional ByVal msg As String = "") Implements IAttachWrapper.CreateSocket
		conNET.CreateSocket(appToken, serverType, serverName, msg)
	End Sub

	Public Function GetAttachmentSuperUser(ByVal appToken As String) As Boolean Implements IAttachWrapper.GetAttachmentSuperUser
		Return conNET.GetAttachmentSuperUser(appToken)
	End Function

	Public Function GetTELTANORPathDataQCCUser(ByVal appToken As String) As String Implements IAttachWrapper.GetTELTANORPathDataQCCUser
		Return conNET.GetTELTANORPathDataQCCUser(appToken)
	End Function

	Public Function GetUsersec(ByVal appToken As String, ByVal usersecKey As String) As String Implements IAttachWrapper.GetUsersec
		Return conNET.GetUsersec(appToken, usersecKey)
	End Function

	Public Function GetCurrentVersion() As String Implements IAttachWrapper.GetCurrentVersion
		Return conNET.GetCurrentVersion()
	End Function

	Public Function GetAttachmentsCount(ByVal appTokenFrom As String, ByVal appID As COMObjects.AttachmentAppID, ByVal docType As COMObjects.AttachmentDocType, ByVal key As String, ByVal dist As String, ByVal FY As String) As Integer Implements IAttachWrapper.GetAttachmentsCount
		Return conNET.GetAttachmentsCount(appTokenFrom, appID, docType, key, dist, FY)
	End Function

	Public Function TestWrapper(ByVal msg As String) As String Implements IAttachWrapper.TestWrapper
		Return conNET.TestWrapper(msg)
	End Function

	''' <summary>
	''' The auto-implemented property never reaches conNET, so a value a COM client sets stays on
	''' this wrapper instance only.
	''' </summary>
	Public Property TestProperty_03_15_2018_A() As String Implements IAttachWrapper.TestProperty_03_15_2018_A
End Class
