' Exposes COMObjects to COM under a fixed GUID and ProgID with a dual class interface.
Imports System.Runtime.InteropServices

<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDual)>
<Guid("782855D0-F2BC-4CDA-9832-B1D8EA89F7B0")>
<ProgId("velrelio.COMObjects")>
Partial Public Class COMObjects

    Public Sub New()

    End Sub

End Class
