Option Explicit On

''' <summary>
''' Declarations that the whole program shares: its name, the kinds of record it links and the three
''' sets of match tables that funCreateTables builds and funGetData fills.
''' </summary>
Friend Module mdlDecl
    Friend Const gs_AppName As String = "IxroLio"

    ' The kinds of record, in the order the window offers them
    Friend Enum DataModule
        Employee
        Client
        Project
        Vendor
        Activity
        Expense
        TimeEntry
        Invoice
        Payment
    End Enum

    Friend LinkedTables As strucLinkedTbls          ' Records found on both sides
    Friend AOTables As strucAOTbls                  ' Records only in the billing database
    Friend QBTables As strucQBTbls                  ' Records only in the company file

    ''' <summary>
    ''' The database connection information that frmMain holds.
    ''' </summary>
    Friend ReadOnly Property [Global] As strucGlobal
        Get
            Return frmMain.DefInstance.GConn
        End Get
    End Property
End Module

Friend Module QBVars
    ''' <summary>
    ''' The QuickBooks session that frmMain holds.
    ''' </summary>
    Friend ReadOnly Property QB As strucQB
        Get
            Return frmMain.DefInstance.QBGlobalSessnMngr
        End Get
    End Property
End Module
