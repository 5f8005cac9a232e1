Imports System.Data.OleDb

''' <summary>
''' Passed ByVal, this arrives as a copy: changed strings and flags stay local, while the Connection
''' object is still shared.
''' </summary>
Friend Structure strucGlobal
    ' Help Files
    '----------------------------------------------------------
    Friend HelpFile As String                       ' This is the name of our compiled help file
    Friend HelpIndex As Integer                     ' Our Base Master Frame Enumerated index

    Friend UseBQSTable As Boolean                   ' If True, then this table holds BQS data from the first run
    Friend SettingPath As String                    ' Path to the Applications settings file.
    Friend Provider As String                       ' OLE DB provider

    ' OLE Database connection variables
    '----------------------------------------------------------
    Friend Database As String                       ' Database physical location
    Friend Connection As OleDbConnection            ' ADO connection object

    ' Displayed Numbers and Money
    '----------------------------------------------------------
    Friend ColorScheme As String
    ''' <summary>
    ''' Held as a Byte, so values run from 0 to 255.
    ''' </summary>
    Friend DecimalPlaces As Byte                    ' How many significant decimal places we'll show
    Friend NumberFormat As String                   ' How we'll display numbers on the screen
    Friend CurrencyFormat As String                 ' How we'll display money (currency) on the screen
End Structure
