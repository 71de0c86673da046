' Holds one numbered key string for COM clients. The marshallers build one of these for each array
' element through the two-argument constructor.
Imports System.Runtime.InteropServices

Partial Public Class COMObjects


    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <Guid("36BA0EB5-0309-4C55-AF64-A2DFF1114C9D")>
    <ProgId("velrelio.EncryptionKey")>
    Public Class EncryptionKey

        Public Property KeyIdx As Integer
        Public Property Key As String

        ''' <summary>
        ''' COM creation needs this public parameterless constructor.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(idx As Integer, key As String)
            Me.KeyIdx = idx
            Me.Key = key
        End Sub

    End Class
End Class
