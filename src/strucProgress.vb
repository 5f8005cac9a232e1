Friend Structure strucProgress
    Friend Form As frmProgress
    ''' <summary>
    ''' Set this on the frmMain field, not a copy, or it drifts from Form.
    ''' </summary>
    Friend IsCreated As Boolean                                 ' Is there a Progress Bar
End Structure
