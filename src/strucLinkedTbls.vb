''' <summary>
''' Has the same nine DataTable fields as the other table structures; copying this structure shares
''' the tables rather than duplicating them.
''' </summary>
Friend Structure strucLinkedTbls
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
