''' <summary>
''' Groups nine DataTable references, one per record kind, so frmMain can hold them in one field;
''' each stays Nothing until assigned.
''' </summary>
Friend Structure strucAOTbls
    Friend Activity As DataTable
    Friend Expense As DataTable
    Friend Employee As DataTable
    Friend Client As DataTable
    Friend Vendor As DataTable
    Friend Project As DataTable
    Friend TimeEntry As DataTable
    Friend Invoice As DataTable
    Friend Payment As DataTable
End Structure
