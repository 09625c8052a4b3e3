' Imports the keys of Brazilian electronic invoices (NF-e) from Excel workbooks the user picks
' into the host workbook's "Chaves Selecionadas" sheet, and reads them back from that sheet.
' SelecionarArquivosExcel supplies paths to ImportarChavesAcesso, which opens each file in a
' hidden Excel instance. ListarChavesAcesso, using EncontrarColuna and ExtrairUltimaLinha, pulls
' the "Chave" column into a 1-based array, and ExportarChavesParaExcel overwrites the target sheet
' with it. CarregarChavesAcesso and CarregarChavesSelecionadas later read that same sheet, so it
' is the state shared between import and use. Failures are reported with a MessageBox and turn
' into Nothing, 0 or empty results rather than exceptions.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Funcoes.Excel
Partial Public Class FuncoesExcel

    Public Structure ReferenciasPlanilha
        Public PlanilhaEncontrada As Worksheet
        Public ColunaChave As Long
        Public Sucesso As Boolean
        Public MensagemErro As String
    End Structure

    ''' <summary>
    ''' Returns full paths, or Nothing when the dialog is cancelled or fails; ImportarChavesAcesso
    ''' skips all work when given Nothing.
    ''' </summary>
    Public Function SelecionarArquivosExcel() As List(Of String)
        Try
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "Arquivos Excel (*.xls;*.xlsx;*.xlsm;*.xlsb)|*.xls;*.xlsx;*.xlsm;*.xlsb"
            openFileDialog.FilterIndex = 1
            openFileDialog.Multiselect = True
            openFileDialog.Title = "Selecione os arquivos Excel"

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Return openFileDialog.FileNames.ToList()
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("Ocorreu um erro ao selecionar os arquivos Excel. Por favor, tente novamente." & vbCrLf &
                            "Detalhes: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of keys exported, taken as the upper bound of the 1-based array. For
    ''' example, keys in rows 3 to 7 give 5. When no file yields keys, the function ends without a
    ''' Return and gives 0. PastasExcel is never reassigned.
    ''' </summary>
    Public Function ImportarChavesAcesso(ByRef PastasExcel As List(Of String)) As Long
        Dim ExcelApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Try
            If PastasExcel IsNot Nothing Then
                ' This is a separate hidden Excel instance, so opening the source files does not
                ' show them to the user. It is quit and released on every way out.
                ExcelApp = New Microsoft.Office.Interop.Excel.Application()
                ExcelApp.Visible = False

                With ExcelApp
                    For Each PastaExcel As String In PastasExcel
                        Dim Workbook As Workbook = Nothing
                        Dim ArrayChaves(,) As Object
                        Try
                            Workbook = .Workbooks.Open(PastaExcel)
                            ' The workbook is closed without saving before exporting, because the
                            ' keys are already copied into the array.
                            ArrayChaves = ListarChavesAcesso(Workbook) 'Funcao que busca as chaves de acesso e armazena em um array
                            If Workbook IsNot Nothing Then
                                Workbook.Close(False)
                                ' LiberarObjeto sets this variable to Nothing through ByRef, so
                                ' the Finally below releases the workbook only when an error
                                ' happened before this point.
                                LiberarObjeto(Workbook)
                            End If
                            If ArrayChaves IsNot Nothing Then
                                ExportarChavesParaExcel(ArrayChaves)
                                ' Stops at the first file that yields keys, so any later paths are
                                ' not opened. The outer Finally still quits Excel.
                                Return UBound(ArrayChaves, 1)
                            End If
                        Catch ex As Exception
                            ' A failure in one file is shown, and the loop goes on to the next
                            ' path.
                            MessageBox.Show("Erro ao processar o arquivo: " & PastaExcel & vbCrLf & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Finally
                            If Workbook IsNot Nothing Then
                                LiberarObjeto(Workbook)
                            End If
                        End Try
                    Next
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("Erro geral: " & ex.Message)
        Finally
            If ExcelApp IsNot Nothing Then
                ExcelApp.Quit()
                LiberarObjeto(ExcelApp)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Drops the COM reference and clears the caller's variable; release errors are ignored, so
    ''' cleanup never throws.
    ''' </summary>
    Private Sub LiberarObjeto(ByRef Objeto As Object)
        Try
            If Objeto IsNot Nothing Then
                Marshal.ReleaseComObject(Objeto)
                Objeto = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 is taken as the header row and the data starts at row 3. Returns a (rows, 1) array
    ''' with lower bounds of 1, or Nothing after showing why.
    ''' </summary>
    Public Function ListarChavesAcesso(ByRef PastaExcel As Workbook) As Object(,)
        Try
            Dim Planilha As Worksheet = Nothing

            Dim ColunaChave As Integer
            Dim UltimaLinha As Long

            'Buscando se existe a planilha "NFE não escriturada" no arquivo Excel
            Try
                ' Worksheets throws when the name is absent, which the Catch turns into the "not
                ' found" message.
                Planilha = PastaExcel.Worksheets("NFE não escriturada")

                'Garantindo que não haja filtro aplicado
                If Planilha.AutoFilterMode Then
                    Planilha.AutoFilterMode = False
                End If

            Catch ex As Exception
                MessageBox.Show("Planilha 'NFE não escriturada' não encontrada!", "Importação de Chaves de Acesso")
                Return Nothing
            End Try

            'Encontrando a coluna "Chave" na planilha
            ColunaChave = EncontrarColuna("Chave", Planilha)
            ' EncontrarColuna gives 0 when the header is absent.
            If ColunaChave <= 0 Then
                MessageBox.Show("Coluna 'Chave' não encontrada na planilha!")
                Return Nothing
            End If

            'ExtraindoUltimaLinha
            UltimaLinha = ExtrairUltimaLinha(Planilha, ColunaChave)

            ' A value of 2 or less means the column holds only the header, or nothing at all. For
            ' example, a header in row 2 and keys down to row 10 gives 10, so cells 3 to 10 are
            ' read (8 keys).
            If UltimaLinha <= 2 Then
                MessageBox.Show("Não foram encontrados dados na coluna 'Chave'!")
                Return Nothing
            End If

            Dim IntervaloDeDados As Range = Planilha.Range(Planilha.Cells(3, ColunaChave), Planilha.Cells(UltimaLinha, ColunaChave))

            ' One cell gives its value, not an array, so it is put in a 1-based (1, 1) array, as
            ' more rows give.
            Dim ArrayTempDados(,) As Object
            If UltimaLinha = 3 Then
                ArrayTempDados = Array.CreateInstance(GetType(Object), {1, 1}, {1, 1})
                ArrayTempDados(1, 1) = IntervaloDeDados.Value
            Else
                ArrayTempDados = IntervaloDeDados.Value
            End If

            Return ArrayTempDados

        Catch ex As Exception
            MessageBox.Show("Erro ao listar chaves de acesso: " & ex.Message)
            Return Nothing
        Finally
            ' Forces collection so COM wrappers left over from the sheet and ranges are finalized
            ' and Excel can exit.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Function


    ''' <summary>
    ''' Starts at the sheet's last row and jumps up to the last non-empty cell of the column. An
    ''' empty column gives row 1.
    ''' </summary>
    Public Function ExtrairUltimaLinha(ByRef Planilha As Worksheet, Coluna As Integer) As Long
        Return Planilha.Cells(Planilha.Rows.Count, Coluna).End(XlDirection.xlUp).Row
    End Function


    Private Function EncontrarColuna(ByVal TituloColuna As String, ByRef Worksheet As Worksheet) As Integer
        ' Searches only row 2 for a cell whose whole value equals the title, and takes the first
        ' match.
        Dim Celula As Range = CType(Worksheet.Rows(2), Range).Find(TituloColuna, , XlFindLookIn.xlValues, XlLookAt.xlWhole, , XlSearchDirection.xlNext)
        If Celula Is Nothing Then
            Return 0
        End If
        Return Celula.Column
    End Function

    ''' <summary>
    ''' Replaces the whole content of "Chaves Selecionadas": a bold header in A1, then one key per
    ''' row from A2.
    ''' </summary>
    Public Sub ExportarChavesParaExcel(Chaves As Object(,))
        Try
            If Chaves Is Nothing Then
                MessageBox.Show("Não há dados para exportar!")
                Return
            End If

            ' Globals.ThisWorkbook is the host workbook, not the hidden instance that opened the
            ' source files. A missing sheet raises an error, which is shown by the Catch.
            Dim Planilha As Worksheet = Globals.ThisWorkbook.Worksheets("Chaves Selecionadas")

            If Planilha.AutoFilterMode Then
                Planilha.AutoFilterMode = False
            End If

            Planilha.Cells.Clear()

            Dim dataRows As Long
            Dim TituloColunaA = Planilha.Cells(1, 1)
            TituloColunaA.Value = "Chaves de Acesso"
            TituloColunaA.Font.Bold = True
            TituloColunaA.HorizontalAlignment = XlHAlign.xlHAlignCenter
            TituloColunaA = Nothing

            ' Range.Value arrays start at 1, so the upper bound is the row count.
            dataRows = UBound(Chaves, 1)

            ' The text format is set before the values. Otherwise Excel would store the 44-digit
            ' keys as numbers and lose digits beyond 15.
            With Planilha.Range("A2").Resize(dataRows, 1)
                .NumberFormat = "@"
                .Value = Chaves
            End With

            Planilha.Columns(1).AutoFit()
            Planilha = Nothing

        Catch ex As Exception
            MessageBox.Show("Erro ao exportar chaves: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Returns trimmed, non-blank, distinct keys in sorted order, with no format check. For
    ''' example, " 123 " and "123" collapse to one "123". It returns an empty list when the sheet
    ''' has no keys or an error occurs.
    ''' </summary>
    Public Function CarregarChavesAcesso() As List(Of String)
        Dim chaves As New List(Of String)
        Try
            Dim Worksheet As Worksheet = Globals.ThisWorkbook.Worksheets("Chaves Selecionadas")
            Dim UltimaLinha As Long = ExtrairUltimaLinha(Worksheet, 1)

            If UltimaLinha < 2 Then
                MessageBox.Show("Nenhuma chave de acesso encontrada na planilha.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return chaves
            End If

            ' Carrega as chaves diretamente para a lista usando LINQ; one cell gives its value, not
            ' an array.
            Dim Valores As Object = Worksheet.Range($"A2:A{UltimaLinha}").Value
            ' Wraps the single value so the LINQ chain below can always enumerate a 2-D array.
            If UltimaLinha = 2 Then Valores = New Object(,) {{Valores}}
            chaves = CType(Valores, Object(,)).
                     Cast(Of Object).
                     Where(Function(x) x IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CStr(x))).
                     Select(Function(x) CStr(x).Trim).
                     Where(Function(x) x.Length > 0).
                     Distinct().
                     OrderBy(Function(x) x).
                     ToList()

            Return chaves

        Catch ex As Exception
            MessageBox.Show($"Erro ao carregar chaves de acesso.{vbCrLf}Detalhes: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Maps each key to {key, status}, with the status taken from column B. Only keys that pass
    ''' ValidarChaveAcesso (44 digits) are kept. Keys are not trimmed here, so a key with
    ''' surrounding spaces is dropped.
    ''' </summary>
    Public Function CarregarChavesSelecionadas() As Dictionary(Of String, String())
        Dim chavesComStatus As New Dictionary(Of String, String())
        Try
            Dim xmlFuncoes As New Funcoes.XML.FuncoesXML()
            Dim Worksheet As Worksheet = Globals.ThisWorkbook.Worksheets("Chaves Selecionadas")
            Dim UltimaLinha As Long = ExtrairUltimaLinha(Worksheet, 1)

            If UltimaLinha < 2 Then
                MessageBox.Show("Nenhuma chave de acesso encontrada na planilha.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return chavesComStatus
            End If

            ' Reading two columns always yields a 2-D array, even for a single row, so no wrapping
            ' is needed here.
            Dim dados As Object(,) = Worksheet.Range($"A2:B{UltimaLinha}").Value

            For i As Integer = 1 To dados.GetLength(0)
                Dim chave As String = CStr(dados(i, 1))
                Dim status As String = ""

                ' Valida apenas a chave, ignorando o status
                If xmlFuncoes.ValidarChaveAcesso(chave) Then
                    ' Obtém o status, se existir, senão string vazia
                    If dados.GetLength(1) >= 2 AndAlso dados(i, 2) IsNot Nothing Then
                        ' An empty cell in column B gives an empty status.
                        status = CStr(dados(i, 2)).Trim()
                    Else
                        status = ""
                    End If

                    ' Cria um array de 2 posições para chave e status
                    Dim valores As String() = New String(1) {chave, status}
                    ' When a key repeats, the status from its first row wins.
                    If Not chavesComStatus.ContainsKey(chave) Then
                        chavesComStatus.Add(chave, valores)
                    End If
                End If
            Next

            Return chavesComStatus

        Catch ex As Exception
            MessageBox.Show($"Erro ao carregar chaves de acesso e status.{vbCrLf}Detalhes: {ex.Message}",
                            "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return New Dictionary(Of String, String())
        End Try
    End Function
End Class
End Namespace
