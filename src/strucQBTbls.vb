''' <summary>
''' Matches strucAOTbls field for field with nine DataTable references, kept by frmMain in one
''' field; each is Nothing until assigned.
''' </summary>
Friend Structure strucQBTbls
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
