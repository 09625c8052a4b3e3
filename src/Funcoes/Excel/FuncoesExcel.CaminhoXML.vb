' Resolves an access key to an XML file path from either a key-to-path map or a key-to-row-array
' map, returning an empty string when the key is absent or the lookup throws.
Namespace Funcoes.Excel

    Partial Public Class FuncoesExcel


        Public Function ObterCaminhoXMLDaChaveAcessoViaTabela(MapaXMLs As Dictionary(Of String, String), ChaveAcesso As String) As String
            Try
                If MapaXMLs.ContainsKey(ChaveAcesso) Then
                    Return MapaXMLs(ChaveAcesso)
                End If

                Return String.Empty
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Function ObterCaminhoXMLDaChaveAcessoViaTabela(ChavesSelecionadas As Dictionary(Of String, String()), ChaveAcesso As String) As String
            Try

                If ChavesSelecionadas.ContainsKey(ChaveAcesso) Then
                    ' Element 0 of the stored row array is returned. An empty array throws here,
                    ' and the catch turns that into an empty string.
                    Return ChavesSelecionadas(ChaveAcesso)(0)
                End If

                Return String.Empty
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

    End Class
End Namespace
