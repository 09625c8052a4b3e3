Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Namespace Funcoes.XML
''' <summary>
''' Finds NF-e XML files and reads the 44-digit access key from their Id attribute.
''' </summary>
Public Class FuncoesXML

    ''' <summary>
    ''' Adds key → path for one file. Empty, malformed or keyless files and invalid keys are skipped
    ''' silently, and any other error is swallowed too. For a repeated key, the first path stays.
    ''' </summary>
    Public Sub MapearXML(CaminhoXML As String, ByRef MapaChaves As Dictionary(Of String, String))
        Try
            Dim fileInfo As FileInfo = New FileInfo(CaminhoXML)

            ' Verifica se o arquivo está vazio antes de carregá-lo no XmlDocument
            If fileInfo.Length = 0 Then
                Return
            End If

            Dim xmlDoc As XmlDocument = New XmlDocument()
            ' With no resolver, external DTDs and entities are not fetched during load.
            xmlDoc.XmlResolver = Nothing

            ' Tenta carregar o arquivo XML
            Try
                xmlDoc.Load(CaminhoXML)
            Catch ex As XmlException
                Return
            End Try

            ' Configura o namespace manager para lidar com elementos namespaced
            Dim xmlNsManager As XmlNamespaceManager = New XmlNamespaceManager(xmlDoc.NameTable)
            xmlNsManager.AddNamespace("nfe", "http://www.portalfiscal.inf.br/nfe")

            ' Procura o atributo 'Id' na tag infNFe
            ' Xpath procura pela primeiro nó onde uma TAG da solicitação acontece
            Dim atributoId As XmlNode = xmlDoc.SelectSingleNode("//@Id", xmlNsManager)

            ' Verifica se o nó e o atributo existem
            If atributoId Is Nothing Then
                Return
            End If

            ' Extrai o valor do atributo Id, removendo o prefixo 'NFe'
            Dim ChaveXML As String = atributoId.Value.Replace("NFe", "")

            ' Valida o valor extraído usando o método ValidarChaveAcesso
            If Not ValidarChaveAcesso(ChaveXML) Then
                Return
            End If

            ' Adiciona a chave ao dicionário
            If Not MapaChaves.ContainsKey(ChaveXML) Then
                MapaChaves.Add(ChaveXML, CaminhoXML)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This checks format only: exactly 44 characters, each passing Char.IsDigit. There is no
    ''' check-digit test.
    ''' </summary>
    Public Function ValidarChaveAcesso(Chave As String) As Boolean
        If Chave IsNot Nothing AndAlso Chave.Length = 44 AndAlso Chave.All(Function(c) Char.IsDigit(c)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Key → first file path found. A missing folder gives a warning and is skipped. Any exception,
    ''' including one from an unreadable subfolder, returns an empty map.
    ''' </summary>
    Public Function ListarArquivosXML(ByRef PastasOrigem As List(Of String)) As Dictionary(Of String, String)
        Dim arquivosXML As New Dictionary(Of String, String)
        Try
            ' Itera por cada pasta fornecida
            For Each pasta As String In PastasOrigem
                If Directory.Exists(pasta) Then
                    ' Percorre todos os arquivos XML na pasta e suas subpastas
                    For Each arquivo As String In Directory.GetFiles(pasta, "*.*", SearchOption.AllDirectories)
                        ' Lowercasing the extension also matches ".XML".
                        If Path.GetExtension(arquivo).ToLower() = ".xml" Then
                            ' Mapeia o arquivo XML e adiciona ao mapa
                            MapearXML(arquivo, arquivosXML)
                        End If
                    Next
                Else
                    MessageBox.Show($"A pasta {pasta} não foi encontrada.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Next
            Return arquivosXML

        Catch ex As Exception
            MessageBox.Show($"Erro ao listar arquivos XML.{vbCrLf}Detalhes: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return New Dictionary(Of String, String)
        End Try
    End Function

    ''' <summary>
    ''' Unlike MapearXML, this throws on every failure and does not validate the key. The original
    ''' exception type is wrapped in a plain Exception.
    ''' </summary>
    Public Function ExtrairChaveXML(ByVal CaminhoArquivo As String) As String
        Try
            If Not File.Exists(CaminhoArquivo) Then
                Throw New FileNotFoundException("Arquivo não encontrado: " & CaminhoArquivo)
            End If

            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            doc.Load(CaminhoArquivo)

            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("nfe", "http://www.portalfiscal.inf.br/nfe")

            ' Requires infNFe in the NF-e namespace, not just any Id attribute.
            Dim node As XmlNode = doc.SelectSingleNode("//nfe:infNFe", ns)

            If node Is Nothing Then
                Throw New Exception("Tag infNFe não encontrada no arquivo")
            End If

            Dim chaveAcesso As String = node.Attributes("Id")?.Value

            If String.IsNullOrEmpty(chaveAcesso) Then
                Throw New Exception("Atributo Id não encontrado na tag infNFe")
            End If

            ' Remove o prefixo "NFe" se existir
            Return chaveAcesso.Replace("NFe", "")

        Catch ex As XmlException
            Throw New Exception("Erro ao processar XML: " & ex.Message)
        Catch ex As Exception
            Throw New Exception("Erro ao extrair chave: " & ex.Message)
        End Try
    End Function

End Class
End Namespace
