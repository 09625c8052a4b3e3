''' <summary>
''' The workbook's host item, made by Excel over the opened document; Globals hands it to the rest
''' of the code.
''' </summary>
Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    Public Sub New(ByVal workbook As Microsoft.Office.Interop.Excel.Workbook)
        MyBase.New(workbook)
        Globals.ThisWorkbook = Me
    End Sub

End Class

Partial Friend NotInheritable Class Globals

    Friend Shared Property ThisWorkbook As ThisWorkbook

End Class
