' Plays Excel's part, which can't run here: opens the workbook document with the Excel stand-in,
' creates the customization over it and raises Startup, shows its actions pane in a window, and
' when that window closes raises Shutdown and saves the workbook, as a user saving in Excel would.
Module Program

    <STAThread>
    Sub Main(args As String())
        Dim caminho = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TransferidorXML.xlsx"))
        Dim pasta = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(caminho)
        Dim customizacao As New TransferidorXML.ThisWorkbook(pasta)
        customizacao.OnStartup()

        Dim janela As New Form With {.Text = Path.GetFileName(caminho), .Width = 240, .Height = 180}
        customizacao.ActionsPane.Dock = DockStyle.Fill
        janela.Controls.Add(customizacao.ActionsPane)
        Application.Run(janela)

        customizacao.OnShutdown()
        pasta.Close(True)
    End Sub

End Module
