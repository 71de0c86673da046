' Outgoing event interface for COMWrapper's sinks. Because it is IDispatch-only, each event is
' delivered through Invoke by DispId, so the names here must match COMWrapper's seven events.
Imports System.Runtime.InteropServices

<ComVisible(True), Guid("710D005F-152C-4E74-B0DE-320E3E8796EF"),
	InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface ICOMCallback
	<DispId(1)> Sub MessageToClient(ByVal msg As String)
	<DispId(2)> Sub NotifySocketConnected(ByVal appToken As String, ByVal socketHandle As String)
	<DispId(3)> Sub NotifySocketDataReceived(ByVal handle As String, ByVal packet As String)
	<DispId(4)> Sub ChannelClosing(ByVal channelInfo As String)
	<DispId(5)> Sub ChannelClosed(ByVal channelInfo As String)
	<DispId(6)> Sub ChannelOpening(ByVal channelInfo As String)
	<DispId(7)> Sub ChannelOpened(ByVal channelInfo As String)
End Interface
