' Stand-in for the VSTO runtime (Microsoft.Office.Tools), which can't run here: the workbook's host
' item over a workbook opened with the Excel stand-in, and its actions pane, a plain WinForms
' container. Excel raises Startup and Shutdown; here the host calls OnStartup and OnShutdown.
Namespace Microsoft.Office.Tools

    Public Class ActionsPane
        Inherits UserControl
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Excel

    Public Class WorkbookBase
        Private ReadOnly pasta As Global.Microsoft.Office.Interop.Excel.Workbook

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Public ReadOnly Property ActionsPane As New Global.Microsoft.Office.Tools.ActionsPane

        Public Sub New(pasta As Global.Microsoft.Office.Interop.Excel.Workbook)
            Me.pasta = pasta
        End Sub

        Public ReadOnly Property Application As Global.Microsoft.Office.Interop.Excel.Application
            Get
                Return pasta.Application
            End Get
        End Property

        Public ReadOnly Property Worksheets(Index As String) As Global.Microsoft.Office.Interop.Excel.Worksheet
            Get
                Return pasta.Worksheets(Index)
            End Get
        End Property

        Public ReadOnly Property CustomDocumentProperties As Object
            Get
                Return New Global.Microsoft.Office.Core.DocumentProperties(pasta.Pasta.CustomProperties)
            End Get
        End Property

        Public Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
