Option Explicit On

Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' The window of the three grids for the chosen kind of record: records already linked, records
''' only in the billing database and records only in QuickBooks, with the commands that fetch them,
''' link a chosen pair and unlink chosen linked rows.
''' </summary>
Public Class frmMainQBLink
    Inherits Form

    Private Shared m_DefInstance As frmMainQBLink

    Friend cboModule As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
    Friend chkAutoMatch As New CheckBox With {.Text = "Auto-match", .AutoSize = True}
    Friend WithEvents btnFetch As New Button With {.Text = "Fetch"}
    Friend WithEvents btnLink As New Button With {.Text = "Link"}
    Friend WithEvents btnUnLink As New Button With {.Text = "Unlink"}
    Friend grdLinked As New UltraGrid With {.Dock = DockStyle.Fill}
    Friend grdBQUnLinked As New UltraGrid With {.Dock = DockStyle.Fill}
    Friend grdQuickBooksUnLinked As New UltraGrid With {.Dock = DockStyle.Fill}

    ''' <summary>
    ''' The window; made anew once closed.
    ''' </summary>
    Friend Shared ReadOnly Property DefInstance As frmMainQBLink
        Get
            If m_DefInstance Is Nothing OrElse m_DefInstance.IsDisposed Then m_DefInstance = New frmMainQBLink
            Return m_DefInstance
        End Get
    End Property

    ''' <summary>
    ''' True when a fetch is to pair unlinked records by the rules of their kind.
    ''' </summary>
    Friend ReadOnly Property AutoMatch As Boolean
        Get
            Return chkAutoMatch.Checked
        End Get
    End Property

    Public Sub New()
        Text = gs_AppName
        ClientSize = New Size(1000, 640)
        For Each dmModule As DataModule In [Enum].GetValues(GetType(DataModule))
            cboModule.Items.Add(dmModule)
        Next
        cboModule.SelectedIndex = 0

        Dim pnlCommands As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        pnlCommands.Controls.AddRange(New Control() {cboModule, chkAutoMatch, btnFetch, btnLink, btnUnLink})

        Dim tblGrids As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 2}
        tblGrids.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tblGrids.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tblGrids.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        tblGrids.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        tblGrids.Controls.Add(funGroup("Linked", grdLinked), 0, 0)
        tblGrids.SetColumnSpan(grdLinked.Parent, 2)
        tblGrids.Controls.Add(funGroup("Only in " & gs_AppName, grdBQUnLinked), 0, 1)
        tblGrids.Controls.Add(funGroup("Only in QuickBooks", grdQuickBooksUnLinked), 1, 1)

        Controls.Add(tblGrids)
        Controls.Add(pnlCommands)
    End Sub

    Private Shared Function funGroup(ByVal sTitle As String, ByVal grdGrid As UltraGrid) As GroupBox
        funGroup = New GroupBox With {.Text = sTitle, .Dock = DockStyle.Fill}
        funGroup.Controls.Add(grdGrid)
    End Function

    Private Sub btnFetch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFetch.Click
        clsIXRERIXProcs.funGetData(cboModule.SelectedItem, grdLinked, grdBQUnLinked, grdQuickBooksUnLinked)
    End Sub

    Private Sub btnLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLink.Click
        clsIXRERIXProcs.funLink(cboModule.SelectedItem, grdLinked, grdBQUnLinked, grdQuickBooksUnLinked)
    End Sub

    Private Sub btnUnLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUnLink.Click
        clsIXRERIXProcs.funUnLink(cboModule.SelectedItem, grdLinked, grdBQUnLinked, grdQuickBooksUnLinked)
    End Sub

End Class
