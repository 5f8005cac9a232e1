Option Explicit On

Imports System.Data.OleDb
Imports System.IO

Imports QBFC5Lib

Public Partial Class frmMain
    ' Bunch of global stuff that is strewn throughout the application
    '------------------------------------------------------------------
    Friend GlobalHelpFile As String                 ' This is the name of our compiled help file

    ''' <summary>
    ''' These fields are structures, so a local copy holds separate values; change members through
    ''' the field itself, though any objects held inside a copy stay shared.
    ''' </summary>
    Friend GConn As strucGlobal                     ' This holds Global database connection information

    Friend QBGlobalSessnMngr As strucQB             ' This holds Global QuickBooks Session stuff

    Friend AOGlobalDBTables As strucAOTbls          ' This holds internal tables of accounting office objects

    Friend QBGlobalDBTables As strucQBTbls          ' This holds internal tables of quickbooks objects

    Friend GlobalProgress As strucProgress          ' This is the information about our progress bar
End Class
