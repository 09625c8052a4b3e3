Imports Microsoft.Office.Interop.Excel

' The workbook tests share Globals.ThisWorkbook, so none runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Temp folders, NF-e files and workbooks for the tests, made as Excel and the user would.</summary>
Friend Module Apoio

    Function NovaPasta() As String
        Dim pasta = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(pasta)
        Return pasta
    End Function

    ''' <summary>A 44-digit access key that ends in n.</summary>
    Function Chave(n As Integer) As String
        Return "3524011234567800019955001" & n.ToString("D19")
    End Function

    ''' <summary>Writes an NF-e file whose infNFe carries the key.</summary>
    Function GravarNFe(caminho As String, chaveAcesso As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(caminho))
        File.WriteAllText(caminho, "<?xml version=""1.0"" encoding=""UTF-8""?><nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"">" &
                          $"<NFe><infNFe Id=""NFe{chaveAcesso}"" versao=""4.00""><ide/></infNFe></NFe></nfeProc>")
        Return caminho
    End Function

    Function CopiarDocumento() As String
        Dim caminho = Path.Combine(NovaPasta(), "TransferidorXML.xlsx")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TransferidorXML.xlsx"), caminho)
        Return caminho
    End Function

    ''' <summary>Opens the document (by default a new copy) as Excel does, with ThisWorkbook over it.</summary>
    Function AbrirDocumento(Optional caminho As String = Nothing) As Workbook
        Dim pasta = New Application().Workbooks.Open(If(caminho, CopiarDocumento()))
        Dim customizacao As New ThisWorkbook(pasta) ' sets Globals.ThisWorkbook
        Return pasta
    End Function

    ''' <summary>Writes text into "Chaves Selecionadas" from A2 down, one row an array, as typed by the user.</summary>
    Sub PreencherChaves(pasta As Workbook, ParamArray linhas As Object()())
        Dim planilha = pasta.Worksheets("Chaves Selecionadas")
        planilha.Range("A2:B20").NumberFormat = "@"
        For i = 0 To linhas.Length - 1
            For j = 0 To linhas(i).Length - 1
                planilha.Cells(i + 2, j + 1).Value = linhas(i)(j)
            Next
        Next
    End Sub

    Function Celula(pasta As Workbook, endereco As String) As Object
        Return pasta.Worksheets("Chaves Selecionadas").Range(endereco).Value
    End Function

End Module
