''' <summary>
''' This is a designer component in namespace TransferidorXML, a different type from
''' Funcoes.XML.FuncoesXML, and it holds no logic.
''' </summary>
Friend Class FuncoesXML
    Inherits System.ComponentModel.Component

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs this class's parameterless constructor first, so InitializeComponent is done before
        ' the container adds it.
        MyClass.New()

        'Necessário para o Windows.Forms Class Composition Designer
        If (container IsNot Nothing) Then
            ' Once added, the container disposes this component along with itself.
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()

        'Chamada necessária para o Windows.Forms Class Composition Designer
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose sits in Finally so it runs even if components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Necessário para o Windows.Forms Class Composition Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows.Forms Class Composition Designer
    'Pode ser modificado usando o Windows.Forms Class Composition Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
