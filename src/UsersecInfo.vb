' Holds one key/value string pair for COM clients. The marshallers rebuild arrays of these through
' the two-argument constructor.
Imports System.Runtime.InteropServices

Partial Public Class COMObjects


    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <Guid("73FB2CB1-D496-4DA6-A6A0-2589D122BB72")>
    <ProgId("velrelio.UsersecInfo")>
    Public Class UsersecInfo

        Public Property UsersecKey As String
        Public Property UsersecValue As String

        ''' <summary>
        ''' COM creation needs this public parameterless constructor.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal key As String, ByVal value As String)
            UsersecKey = key
            UsersecValue = value
        End Sub

    End Class
End Class
