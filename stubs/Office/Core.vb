' Stand-in for Office's shared library (Microsoft.Office.Core), which can't run here: the folder
' picker that Excel's Application.FileDialog hands out, shown as WinForms' FolderBrowserDialog, and
' the workbook's custom document properties, kept in the .xlsx through ClosedXML.
Namespace Microsoft.Office.Core

    Public Enum MsoFileDialogType
        msoFileDialogFolderPicker = 4
    End Enum

    Public Enum MsoDocProperties
        msoPropertyTypeString = 4
    End Enum

    ''' <summary>A folder picker; FolderBrowserDialog picks one folder at a time.</summary>
    Public Class FileDialog
        Public Property AllowMultiSelect As Boolean
        Public Property Title As String
        Public ReadOnly Property SelectedItems As New FileDialogSelectedItems

        ''' <summary>-1 when a folder is chosen, 0 on cancel.</summary>
        Public Function Show() As Integer
            Using dialogo As New FolderBrowserDialog With {.Description = Title}
                If dialogo.ShowDialog() <> DialogResult.OK Then Return 0
                SelectedItems.Caminhos.Add(dialogo.SelectedPath)
                Return -1
            End Using
        End Function
    End Class

    ''' <summary>The chosen folders, numbered from 1.</summary>
    Public Class FileDialogSelectedItems
        Friend ReadOnly Caminhos As New List(Of String)

        Public ReadOnly Property Count As Integer
            Get
                Return Caminhos.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As String
            Get
                Return Caminhos(Index - 1)
            End Get
        End Property
    End Class

    Public Class DocumentProperties
        Implements IEnumerable

        Private ReadOnly propriedades As IXLCustomProperties

        Friend Sub New(propriedades As IXLCustomProperties)
            Me.propriedades = propriedades
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return propriedades.Select(Function(p) New DocumentProperty(p)).GetEnumerator()
        End Function

        ''' <summary>Only text properties (msoPropertyTypeString) are made here.</summary>
        Public Function Add(Name As String, LinkToContent As Boolean, Type As MsoDocProperties, Value As Object) As DocumentProperty
            propriedades.Add(Name, CStr(Value))
            Return New DocumentProperty(propriedades.CustomProperty(Name))
        End Function
    End Class

    Public Class DocumentProperty
        Private ReadOnly propriedade As IXLCustomProperty

        Friend Sub New(propriedade As IXLCustomProperty)
            Me.propriedade = propriedade
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return propriedade.Name
            End Get
        End Property

        Public Property Value As Object
            Get
                Return propriedade.Value
            End Get
            Set(value As Object)
                propriedade.Value = value
            End Set
        End Property
    End Class

End Namespace
