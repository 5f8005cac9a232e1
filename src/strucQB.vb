Option Explicit On

Imports QBFC5Lib

Friend Structure strucQB
    ''' <summary>
    ''' Every copy of this structure refers to the same session manager, so ending a session affects
    ''' them all.
    ''' </summary>
    Friend SessionManager As QBSessionManager                   ' Holds a session manager open
    Friend Country As String                                    ' Which Quickbooks country connection 
    Friend MajorVer As Short                                    ' These have to be a 16-bit integer 
    Friend MinorVer As Short                                    '  e.g. long integers create the exceptions
End Structure
