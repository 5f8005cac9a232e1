Option Explicit On

''' <summary>
''' The progress window of a fetch, held in frmMain.GlobalProgress: it shows, moves its bar, tells
''' whether Cancel was pressed and closes.
''' </summary>
Friend Class clsProgress

    Friend Shared Sub subShowProgressWindow(ByVal sCaption As String)
        subCloseProgressWindow()
        With frmMain.DefInstance.GlobalProgress
            .Form = New frmProgress
            .Form.Text = sCaption
            .Form.Show()
            .IsCreated = True
        End With
    End Sub

    ''' <summary>
    ''' Moves the bar to position of total, and lets the window paint and take a click on Cancel.
    ''' </summary>
    Friend Shared Sub subUpdateProgressWindow(ByVal lPosition As Long, ByVal lTotal As Long)
        With frmMain.DefInstance.GlobalProgress
            If .IsCreated Then
                .Form.pgbProgress.Maximum = CInt(lTotal)
                .Form.pgbProgress.Value = CInt(lPosition)
            End If
        End With
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' True from the click on Cancel until the window closes.
    ''' </summary>
    Friend Shared Function funGetCancelStatus() As Boolean
        With frmMain.DefInstance.GlobalProgress
            Return .IsCreated AndAlso .Form.Cancelled
        End With
    End Function

    Friend Shared Sub subCloseProgressWindow()
        With frmMain.DefInstance.GlobalProgress
            If .IsCreated Then .Form.Close()
            .Form = Nothing
            .IsCreated = False
        End With
    End Sub

End Class
