' Defines the COM-visible enumerations used by the COMObjects types: server platform and server
' identifier for ServerInfo, and attachment document types and application IDs. Every member is
' numbered from 1, so an enum field left at its default of 0 matches no named member.
Imports System.Runtime.InteropServices

Partial Public Class COMObjects

    <ComVisible(True)>
    Public Enum ServerType
        Linux = 1
        HP = 2
    End Enum

    <ComVisible(True)>
    Public Enum ServerNames
        ''' <summary>
        ''' ServerInfo.ToString prints these names through Enum.GetName, so renaming a member
        ''' changes that output.
        ''' </summary>
        AR01 = 1
        CMDC = 2
        EPLN = 3
        ESM = 4
        FA01 = 5
        GL01 = 6
        HR01 = 7
        JS01 = 8
        MF01 = 9
        MM01 = 10
        SY01 = 11
    End Enum

    <ComVisible(True)>
    Public Enum AttachmentDocType
        ''' <summary>
        ''' MarshallLayout converts this enum to the MarshallerObjects type by its numeric value, so
        ''' these numbers must line up with that type's members.
        ''' </summary>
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

    <ComVisible(True)>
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


End Class
