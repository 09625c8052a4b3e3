''' <summary>
''' The workbook's actions pane: one button a job, each calling the existing functions.
''' </summary>
Public Class PainelAcoes

    Private fnExcel As New Funcoes.Excel.FuncoesExcel
    Private fnXML As New Funcoes.XML.FuncoesXML
    Private fnGeral As New Utilitarios.Geral

    Private Sub btnImportarChaves_Click(sender As Object, e As EventArgs) Handles btnImportarChaves.Click
        fnExcel.ImportarChavesAcesso(fnExcel.SelecionarArquivosExcel())
    End Sub

    Private Sub btnPastaDestino_Click(sender As Object, e As EventArgs) Handles btnPastaDestino.Click
        DefinirPastaDestino()
    End Sub

    Private Sub btnTransferirXMLs_Click(sender As Object, e As EventArgs) Handles btnTransferirXMLs.Click
        ' A stored destination is reused; when none is stored the user picks one, and cancelling
        ' that picker ends the transfer before any source folder is asked for.
        Dim PastaDestino As String = fnGeral.ObterPastaDestino()
        If PastaDestino = String.Empty Then PastaDestino = DefinirPastaDestino()
        If PastaDestino = String.Empty Then Return

        Dim PastasOrigem As List(Of String) = fnGeral.SelecionarMultiplasPastas()
        If PastasOrigem.Count = 0 Then Return

        ' The source folders are scanned into a key-to-path map, and the same selected-keys map
        ' goes to the transfer and then to the status update.
        Dim MapaXMLs = fnXML.ListarArquivosXML(PastasOrigem)
        Dim ChavesSelecionadas = fnExcel.CarregarChavesSelecionadas()
        fnGeral.TransferirArquivosXML(ChavesSelecionadas, MapaXMLs, PastaDestino)
        fnGeral.AtualizarStatusChavesAcesso(ChavesSelecionadas)
    End Sub

    ''' <summary>Returns the folder chosen and stored, or an empty string on cancel.</summary>
    Private Function DefinirPastaDestino() As String
        Dim Pasta As String = fnGeral.SelecionarPasta()
        ' Only a non-empty choice is saved, so cancelling keeps any destination stored earlier.
        If Pasta <> String.Empty Then fnGeral.SalvarPastaDestino(Pasta)
        Return Pasta
    End Function

End Class
