' Builds a preview of a named search template by loading a resource dictionary, taking the control
' template keyed "Exemplo_" plus the name, and placing it in a fixed-height Viewbox.
Imports System.Windows.Controls
Imports System.Windows
Public Class Template_Busca


    Public Property Nome_Template As String
    Public Property Conteudo As Viewbox

    Public Sub New(Nome_Template As String)
        Me.Nome_Template = Nome_Template

        Dim uriEstilos As New Uri("/S9_Recursos;component/Exemplos_Templates_Busca.xaml", UriKind.Relative)
        Dim rd_Estilos As ResourceDictionary = Application.LoadComponent(uriEstilos)
        Dim ControlTemplate As ControlTemplate = rd_Estilos("Exemplo_" & Nome_Template)

        Dim Componente As New ContentControl
        Componente.Template = ControlTemplate

        Conteudo = New Viewbox
        ' With only the height fixed, the Viewbox scales the template uniformly.
        Conteudo.Height = 30
        Conteudo.Child = Componente

    End Sub

End Class
