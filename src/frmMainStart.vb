Option Explicit On

Imports System.Data.OleDb
Imports System.IO

Imports QBFC5Lib

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' The one frmMain, which holds the globals; it is never shown.
    ''' </summary>
    Friend Shared ReadOnly DefInstance As New frmMain

    ''' <summary>
    ''' The start: the settings file is the first argument, or IxroLio.ini beside the program.
    ''' </summary>
    Friend Shared Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        If funStartUp(If(args.Length > 0, args(0), Path.Combine(Application.StartupPath, gs_AppName & ".ini"))) Then
            Application.Run(frmMainQBLink.DefInstance)
            QBVars.QB.SessionManager.EndSession()
            QBVars.QB.SessionManager.CloseConnection()
        End If
    End Sub

    ''' <summary>
    ''' Reads the settings file (lines of Provider=, Database= and CompanyFile=), opens the billing
    ''' database and the QuickBooks session, and builds the match tables. A failure is shown, and
    ''' gives False.
    ''' </summary>
    Friend Shared Function funStartUp(ByVal sSettingPath As String) As Boolean
        Dim sCompanyFile As String = ""

        Try
            With DefInstance
                .GConn.SettingPath = sSettingPath
                For Each sLine As String In File.ReadAllLines(sSettingPath)
                    Dim iPos As Integer = sLine.IndexOf("=")
                    If iPos > 0 Then
                        Select Case sLine.Substring(0, iPos).Trim.ToUpper
                            Case "PROVIDER" : .GConn.Provider = sLine.Substring(iPos + 1).Trim
                            Case "DATABASE" : .GConn.Database = sLine.Substring(iPos + 1).Trim
                            Case "COMPANYFILE" : sCompanyFile = sLine.Substring(iPos + 1).Trim
                        End Select
                    End If
                Next

                .GConn.Connection = New OleDbConnection("Provider=" & .GConn.Provider & ";Data Source=" & .GConn.Database)
                .GConn.Connection.Open()

                .QBGlobalSessnMngr.SessionManager = New QBSessionManager
                .QBGlobalSessnMngr.Country = "US"
                .QBGlobalSessnMngr.MajorVer = 5
                .QBGlobalSessnMngr.MinorVer = 0
                .QBGlobalSessnMngr.SessionManager.OpenConnection("", gs_AppName)
                .QBGlobalSessnMngr.SessionManager.BeginSession(sCompanyFile, ENOpenMode.omDontCare)
            End With

            Return clsIXRERIXProcs.funCreateTables()

        Catch ex As Exception
            clsProcs.subExceptionHandler(ex, True)
            Return False
        End Try
    End Function

End Class
