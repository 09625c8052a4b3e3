' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel), which can't run here and has no COM:
' only the members that TransferidorXML calls, with Excel's semantics, doing the work on .xlsx and
' .xlsm files through ClosedXML. It opens no .xls or .xlsb file.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlDirection
        xlUp = -4162
    End Enum

    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Public Enum XlLookAt
        xlWhole = 1
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
    End Enum

    Public Class Application
        Public Property Visible As Boolean

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return New Workbooks(Me)
            End Get
        End Property

        Public ReadOnly Property FileDialog(fileDialogType As Global.Microsoft.Office.Core.MsoFileDialogType) As Global.Microsoft.Office.Core.FileDialog
            Get
                Return New Global.Microsoft.Office.Core.FileDialog()
            End Get
        End Property

        ''' <summary>Excel's TRANSPOSE of a one-dimensional array: a 1-based (n, 1) array.</summary>
        Public Function Transpose(Arg1 As Object) As Object
            Dim coluna As Array = Array.CreateInstance(GetType(Object), {Arg1.Length, 1}, {1, 1})
            Dim linha As Integer = 0
            For Each valor In Arg1
                linha += 1
                coluna.SetValue(valor, linha, 1)
            Next
            Return coluna
        End Function

        ''' <summary>Ends Excel's process; the stand-in runs none, so there is nothing to end.</summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly excel As Application

        Friend Sub New(excel As Application)
            Me.excel = excel
        End Sub

        ''' <summary>Throws, as Excel does, for a file that it can't open.</summary>
        Public Function Open(Filename As String) As Workbook
            Return New Workbook(New XLWorkbook(Filename), excel)
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Pasta As XLWorkbook
        Friend ReadOnly Application As Application

        Friend Sub New(pasta As XLWorkbook, application As Application)
            Me.Pasta = pasta
            Me.Application = application
        End Sub

        ''' <summary>Throws for a sheet that the workbook lacks.</summary>
        Public ReadOnly Property Worksheets(Index As String) As Worksheet
            Get
                Return New Worksheet(Pasta.Worksheet(Index))
            End Get
        End Property

        Public Sub Save()
            Pasta.Save()
        End Sub

        Public Sub Close(SaveChanges As Boolean)
            If SaveChanges Then Save()
            Pasta.Dispose()
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly planilha As IXLWorksheet

        Friend Sub New(planilha As IXLWorksheet)
            Me.planilha = planilha
        End Sub

        ''' <summary>Switching it off removes the filter and shows the rows that it hid.</summary>
        Public Property AutoFilterMode As Boolean
            Get
                Return planilha.AutoFilter.IsEnabled
            End Get
            Set(value As Boolean)
                If Not value Then planilha.AutoFilter.Clear()
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(planilha.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber), "celulas")
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Cells.Intervalo, "linhas")
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Cells.Intervalo, "colunas")
            End Get
        End Property

        ''' <summary>Range("A2"), Range("A2:B9") or the block from one cell to another.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Range = Nothing) As Range
            Get
                If Cell2 Is Nothing Then Return New Range(planilha.Range(CStr(Cell1)), "celulas")
                Return New Range(planilha.Range(CType(Cell1, Range).Intervalo.RangeAddress.FirstAddress, Cell2.Intervalo.RangeAddress.LastAddress), "celulas")
            End Get
        End Property
    End Class

    Public Class Range
        Friend ReadOnly Intervalo As IXLRange
        ' What Item(n) and Count take one at a time: "celulas", "linhas" (Rows) or "colunas" (Columns).
        Private ReadOnly partes As String

        Friend Sub New(intervalo As IXLRange, partes As String)
            Me.Intervalo = intervalo
            Me.partes = partes
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return Intervalo.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Intervalo.RangeAddress.FirstAddress.ColumnNumber
            End Get
        End Property

        Public ReadOnly Property Count As Long
            Get
                If partes = "linhas" Then Return Intervalo.RowCount()
                If partes = "colunas" Then Return Intervalo.ColumnCount()
                Return CLng(Intervalo.RowCount()) * Intervalo.ColumnCount()
            End Get
        End Property

        ''' <summary>Cells(row, column), counted from this range's first cell; Rows(n) and Columns(n).</summary>
        Default Public ReadOnly Property Item(RowIndex As Integer, Optional ColumnIndex As Integer = 0) As Range
            Get
                Dim ultima = Intervalo.RangeAddress.LastAddress
                If partes = "linhas" Then Return Bloco(Row + RowIndex - 1, Column, Row + RowIndex - 1, ultima.ColumnNumber)
                If partes = "colunas" Then Return Bloco(Row, Column + RowIndex - 1, ultima.RowNumber, Column + RowIndex - 1)
                Return Bloco(Row + RowIndex - 1, Column + ColumnIndex - 1, Row + RowIndex - 1, Column + ColumnIndex - 1)
            End Get
        End Property

        Public Function Resize(RowSize As Integer, ColumnSize As Integer) As Range
            Return Bloco(Row, Column, Row + RowSize - 1, Column + ColumnSize - 1)
        End Function

        ''' <summary>Only xlUp: the last filled cell above this one, or row 1 where there is none.</summary>
        Public ReadOnly Property [End](Direction As XlDirection) As Range
            Get
                Dim linha = Intervalo.Worksheet.Column(Column).CellsUsed().
                    Select(Function(c) c.Address.RowNumber).Where(Function(r) r < Row).DefaultIfEmpty(1).Max()
                Return Bloco(linha, Column, linha, Column)
            End Get
        End Property

        ''' <summary>
        ''' Whole-cell, case-insensitive match on the values, row by row. As in Excel with no After, the
        ''' search starts after the range's first cell, so that cell is tried last. Nothing when absent.
        ''' </summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As XlFindLookIn = XlFindLookIn.xlValues,
                             Optional LookAt As XlLookAt = XlLookAt.xlWhole, Optional SearchOrder As Object = Nothing,
                             Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext) As Range
            Dim primeira = Intervalo.FirstCell().Address
            Dim celula = Intervalo.CellsUsed().
                Where(Function(c) String.Equals(c.GetFormattedString(), CStr(What), StringComparison.OrdinalIgnoreCase)).
                OrderBy(Function(c) c.Address.Equals(primeira)).FirstOrDefault()
            If celula Is Nothing Then Return Nothing
            Return New Range(celula.AsRange(), "celulas")
        End Function

        ''' <summary>
        ''' One cell gives its value, several a 1-based Object(,). A scalar sets every cell, a 2-D array
        ''' sets each cell from its own element.
        ''' </summary>
        Public Property Value As Object
            Get
                If Intervalo.RowCount() = 1 AndAlso Intervalo.ColumnCount() = 1 Then Return Ler(Intervalo.FirstCell().Value)
                Dim valores As Array = Array.CreateInstance(GetType(Object), {Intervalo.RowCount(), Intervalo.ColumnCount()}, {1, 1})
                For Each celula In Intervalo.CellsUsed()
                    valores.SetValue(Ler(celula.Value), celula.Address.RowNumber - Row + 1, celula.Address.ColumnNumber - Column + 1)
                Next
                Return valores
            End Get
            Set(valor As Object)
                Dim valores As Array = TryCast(valor, Array)
                For i = 1 To Intervalo.RowCount()
                    For j = 1 To Intervalo.ColumnCount()
                        Gravar(Intervalo.Cell(i, j), If(valores Is Nothing, valor,
                               valores.GetValue(valores.GetLowerBound(0) + i - 1, valores.GetLowerBound(1) + j - 1)))
                    Next
                Next
            End Set
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Intervalo.Style.NumberFormat.Format = value
            End Set
        End Property

        Public ReadOnly Property Font As IXLFont
            Get
                Return Intervalo.Style.Font
            End Get
        End Property

        ''' <summary>xlHAlignCenter is the one alignment here.</summary>
        Public WriteOnly Property HorizontalAlignment As XlHAlign
            Set(value As XlHAlign)
                Intervalo.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            End Set
        End Property

        ''' <summary>Fits the width of this range's columns to their contents.</summary>
        Public Sub AutoFit()
            Intervalo.Worksheet.Columns(Column, Intervalo.RangeAddress.LastAddress.ColumnNumber).AdjustToContents()
        End Sub

        Public Sub Clear()
            Intervalo.Clear()
        End Sub

        Private Function Bloco(linha1 As Integer, coluna1 As Integer, linha2 As Integer, coluna2 As Integer) As Range
            Return New Range(Intervalo.Worksheet.Range(linha1, coluna1, linha2, coluna2), "celulas")
        End Function

        Private Shared Function Ler(valor As XLCellValue) As Object
            If valor.IsBlank Then Return Nothing
            If valor.IsNumber Then Return valor.GetNumber()
            If valor.IsBoolean Then Return valor.GetBoolean()
            If valor.IsDateTime Then Return valor.GetDateTime()
            Return valor.ToString()
        End Function

        ' As in Excel, an empty text empties the cell, and a text that reads as a number is stored as
        ' a number unless the cell is formatted as text ("@").
        Private Shared Sub Gravar(celula As IXLCell, valor As Object)
            If valor Is Nothing OrElse "".Equals(valor) Then
                celula.Clear(XLClearOptions.Contents)
            ElseIf TypeOf valor Is String AndAlso Not celula.Style.NumberFormat.Format = "@" AndAlso
                   Not celula.Style.NumberFormat.NumberFormatId = 49 AndAlso IsNumeric(valor) Then
                celula.Value = CDbl(valor)
            Else
                celula.Value = XLCellValue.FromObject(valor)
            End If
        End Sub
    End Class

End Namespace
