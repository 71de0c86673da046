' Stand-in for the marshaller types of the LorroZo WCF services library, which no registry serves:
' only the members that the wrapper's marshallers and COMWrapper use. The enums carry the same
' names and numbers as COMObjects', since the marshallers convert by number.
Namespace LorroZo.WCFServices.MarshallerObjects

    ''' <summary>
    ''' Defines plain data types for marshalling: two numbered enums for attachment apps and
    ''' document types, and classes for encryption keys, server entries, user-security key/value
    ''' pairs and the global socket settings that gather them. Apart from constructors that copy
    ''' their arguments into properties, these types have only auto-properties and no methods.
    ''' </summary>
    Public Enum AttachmentAppID
        AccountsPayable = 1
        Vendors = 2
        Payroll = 3
        Retirement = 4
        Personnel = 5
        FixedAssets = 6
        Stores = 7
        GeneralLedger = 8
    End Enum

    Public Enum AttachmentDocType
        GetAllForAppID = 1
        APY_Requisition = 2
        APY_PurchaseOrder = 3
        APY_Payment = 4
        VEN_Contract = 5
        VEN_W9 = 6
        VEN_Other = 7
        APY_PayVoucher = 8
        APY_TravelClaims = 9
        APY_CreditMemos = 10
        APY_RevolvingCash = 11
        APY_SetupPayables = 12
        APY_PayablesPayments = 13
        APY_Liabilities = 14
        APB_Batch = 15
        FAS_Assets = 16
        STRS_Issues = 17
        STRS_BackIssues = 18
        STRS_CancelledIssues = 19
        STRS_Orders = 20
        STRS_BackOrders = 21
        STRS_Receipts = 22
        STRS_Adjustments = 23
        STRS_Credits = 24
        STRS_StockItems = 25
        GL_DC = 26
        GL_JE = 27
        GL_TF = 28
        GL_TV = 29
        Pay_Transfer = 30
        Pay_XFundTransfer = 31
        HR_Function_001001 = 32
        HR_Function_001002 = 33
        HR_Function_001003 = 34
    End Enum

    Public Class EncryptionKey
        Public Property KeyIdx As Integer
        Public Property Key As String

        Public Sub New(idx As Integer, key As String)
            KeyIdx = idx
            Me.Key = key
        End Sub
    End Class

    ''' <summary>
    ''' ServerType and ServerName hold the numbers of COMObjects.ServerType and ServerNames.
    ''' </summary>
    Public Class ServerInfo
        Public Property ServerType As Integer
        Public Property ServerName As Integer
        Public Property ServerIP As String
        Public Property ServerPort As String

        Public Sub New(serverType As Integer, serverName As Integer, ip As String, port As String)
            Me.ServerType = serverType
            Me.ServerName = serverName
            ServerIP = ip
            ServerPort = port
        End Sub
    End Class

    Public Class UsersecInfo
        Public Property UsersecKey As String
        Public Property UsersecVal As String

        Public Sub New(key As String, value As String)
            UsersecKey = key
            UsersecVal = value
        End Sub
    End Class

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
        Public Property KeyString1 As String
        Public Property KeyString2 As String
        Public Property EncryptionKeys As EncryptionKey()

        Public Property ConnectionWaitTime As String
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

        Public Property ServerInfoTable As ServerInfo()
        Public Property UsersecInfoTable As UsersecInfo()
    End Class

End Namespace
