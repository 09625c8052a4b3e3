''' <summary>
''' At Startup, adds a PainelAcoes to the actions pane; Shutdown does nothing.
''' </summary>
Public Class ThisWorkbook

    Private Sub ThisWorkbook_Startup() Handles Me.Startup
        Me.ActionsPane.Controls.Add(New PainelAcoes())
    End Sub

    Private Sub ThisWorkbook_Shutdown() Handles Me.Shutdown

    End Sub

End Class
