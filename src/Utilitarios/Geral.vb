' Workbook helpers that pick folders through Excel's FileDialog, store and read a destination
' folder in the workbook's "PASTA_DESTINO" custom document property, copy the XML file of each
' selected access key into that folder, and write each key and its status to the "Chaves
' Selecionadas" sheet. TransferirArquivosXML writes a status into element 1 of each row array in
' the selection map. AtualizarStatusChavesAcesso then reads that element, so it must run after the
' transfer to show current results. Errors are shown in message boxes, and the methods fall back
' to empty results instead of rethrowing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports TransferidorXML.Funcoes.Excel

Namespace Utilitarios

    Public Class Geral


        Private fnExcel As TransferidorXML.Funcoes.Excel.FuncoesExcel = New TransferidorXML.Funcoes.Excel.FuncoesExcel


        ''' <summary>
        ''' Returns the one folder chosen, or an empty string. The empty string is returned both
        ''' when the user cancels and when an error occurs.
        ''' </summary>
        Public Function SelecionarPasta() As String
            Dim escolherPasta As Microsoft.Office.Core.FileDialog = Nothing

            Try
                ' Criando o diálogo de seleção de pasta.
                escolherPasta = Globals.ThisWorkbook.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFolderPicker)
                escolherPasta.AllowMultiSelect = False
                escolherPasta.Title = "Selecione a pasta onde os XMLS serão armazenados"

                ' Exibindo o diálogo e verificando se uma pasta foi selecionada.
                If escolherPasta.Show = True AndAlso escolherPasta.SelectedItems.Count > 0 Then
                    ' FileDialog.SelectedItems is a 1-based COM collection, so the only selection
                    ' is item 1.
                    Return escolherPasta.SelectedItems.Item(1).ToString()
                Else
                    Return String.Empty
                End If
            Catch ex As Exception
                MsgBox("Ocorreu um erro ao selecionar a pasta. Por favor, tente novamente." & vbCrLf & "Detalhes: " & ex.Message, vbExclamation, "Erro")
                Return String.Empty
            Finally
                ' Runs on every exit path, including the early returns, so the COM wrapper for the
                ' dialog is always released.
                If escolherPasta IsNot Nothing Then
                    If Marshal.IsComObject(escolherPasta) Then Marshal.ReleaseComObject(escolherPasta)
                    escolherPasta = Nothing
                End If
            End Try

        End Function
        Public Function SelecionarMultiplasPastas() As List(Of String)


            Dim escolherPasta As Microsoft.Office.Core.FileDialog = Nothing
            Dim CaminhoPastas As New List(Of String)

            Try
                ' Criando o diálogo de seleção de pasta.
                escolherPasta = Globals.ThisWorkbook.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFolderPicker)
                escolherPasta.AllowMultiSelect = True
                escolherPasta.Title = "Selecione as pastas onde estão os XMLS"

                ' Exibindo o diálogo e verificando se uma pasta foi selecionada.
                If escolherPasta.Show = True Then
                    ' The loop runs from 1 to Count because the COM collection is 1-based. A
                    ' cancelled dialog never reaches this loop.
                    For i As Integer = 1 To escolherPasta.SelectedItems.Count
                        CaminhoPastas.Add(escolherPasta.SelectedItems(i))
                    Next

                    Return CaminhoPastas
                End If
                ' A cancel yields a new empty list, and so does an error in the catch below.
                Return New List(Of String)
            Catch ex As Exception
                MessageBox.Show("Ocorreu um erro ao selecionar as pastas. Por favor, tente novamente." & vbCrLf & vbCrLf & "Detalhes: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return New List(Of String)
            Finally
                If escolherPasta IsNot Nothing Then
                    If Marshal.IsComObject(escolherPasta) Then Marshal.ReleaseComObject(escolherPasta)
                    escolherPasta = Nothing
                End If
            End Try
        End Function
        ''' <summary>
        ''' Updates the existing "PASTA_DESTINO" property if one is found. Otherwise it adds a new
        ''' string property that is not linked to content, so the workbook keeps a single entry
        ''' under that name.
        ''' </summary>
        Public Sub SalvarPastaDestino(Caminho As String)
            Try
                Dim propriedades = DirectCast(Globals.ThisWorkbook.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties)
                Dim encontrouPropriedade As Boolean = False

                For Each propriedade As Microsoft.Office.Core.DocumentProperty In propriedades
                    If propriedade.Name = "PASTA_DESTINO" Then
                        propriedade.Value = Caminho
                        encontrouPropriedade = True
                        Exit For
                    End If
                Next

                If Not encontrouPropriedade Then
                    propriedades.Add("PASTA_DESTINO", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Caminho)
                End If
            Catch ex As Exception
                MessageBox.Show("Erro ao salvar a pasta destino: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string when the property is missing. It also returns one when the
        ''' lookup throws, for example when the property's Value is Nothing and ToString fails.
        ''' </summary>
        Public Function ObterPastaDestino() As String
            Try
                Dim propriedades = DirectCast(Globals.ThisWorkbook.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties)

                For Each propriedade As Microsoft.Office.Core.DocumentProperty In propriedades
                    If propriedade.Name = "PASTA_DESTINO" Then
                        Return propriedade.Value.ToString()
                    End If
                Next

                Return String.Empty

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Each row array is changed in place, and element 1 gets "Arquivo Copiado" or "XML não
        ''' Localizado", so every array needs at least two elements. Any exception, such as a short
        ''' array or a failed copy, ends the whole loop. Keys already processed keep their new
        ''' status, and the rest keep whatever status they had.
        ''' </summary>
        Public Sub TransferirArquivosXML(ByRef MapaChavesSelecionadas As Dictionary(Of String, String()), MapaXMLs As Dictionary(Of String, String), PastaDestino As String)

            Try
                If Not Directory.Exists(PastaDestino) Then
                    Directory.CreateDirectory(PastaDestino)
                End If

                ' Enumerates a snapshot of the keys because the loop assigns to dictionary
                ' entries, and changing the dictionary can invalidate an enumerator over its live
                ' Keys collection.
                For Each ChaveAcesso In MapaChavesSelecionadas.Keys.ToList()
                    Dim DadosLinha() As String = MapaChavesSelecionadas(ChaveAcesso)

                    If MapaXMLs.ContainsKey(ChaveAcesso) Then
                        Dim CaminhoXML = MapaXMLs(ChaveAcesso)

                        If File.Exists(CaminhoXML) Then
                            ' Only the source file name is kept, and the copy overwrites. So if
                            ' two keys map to A\x.xml and B\x.xml, only the one processed later
                            ' remains in the destination folder.
                            Dim CaminhoDestino = Path.Combine(PastaDestino, Path.GetFileName(CaminhoXML))
                            File.Copy(CaminhoXML, CaminhoDestino, True)

                            DadosLinha(1) = "Arquivo Copiado"
                            MapaChavesSelecionadas(ChaveAcesso) = DadosLinha
                        Else
                            DadosLinha(1) = "XML não Localizado"
                            MapaChavesSelecionadas(ChaveAcesso) = DadosLinha
                        End If
                    Else
                        DadosLinha(1) = "XML não Localizado"
                        MapaChavesSelecionadas(ChaveAcesso) = DadosLinha
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("Erro ao copiar arquivos: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Keys go to column A and status to column B, starting at row 2. Keys and Values enumerate
        ''' in the same order, so each status lines up with its key. For 3 entries, A2:A4 and B2:B4
        ''' are filled.
        ''' </summary>
        Public Sub AtualizarStatusChavesAcesso(MapaChavesSelecionadas As Dictionary(Of String, String()))
            Try
                Dim WsChavesSelecionadas As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Chaves Selecionadas")

                ' An empty map leaves the sheet untouched, because Resize(0, 1) would be an
                ' invalid range. The sheet lookup runs before this check, so a missing sheet still
                ' shows an error.
                If MapaChavesSelecionadas.Count = 0 Then
                    Exit Sub
                End If

                Dim ChavesAcesso = MapaChavesSelecionadas.Keys.ToList()
                Dim StatusArquivos = MapaChavesSelecionadas.Values.Select(Function(x) x(1)).ToList()

                Dim ArrayChavesAcesso() As Object = ChavesAcesso.ToArray()
                Dim ArrayStatus() As Object = StatusArquivos.ToArray()

                ' Transpose turns the one-dimensional array, which Excel treats as a single row,
                ' into a column. That matches the shape of the N-by-1 target range.
                WsChavesSelecionadas.Range("A2").Resize(ChavesAcesso.Count, 1).Value = Globals.ThisWorkbook.Application.Transpose(ArrayChavesAcesso)
                WsChavesSelecionadas.Range("B2").Resize(StatusArquivos.Count, 1).Value = Globals.ThisWorkbook.Application.Transpose(ArrayStatus)

            Catch ex As Exception
                MessageBox.Show("Erro ao atualizar status dos XMLS." & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
    End Class

End Namespace
