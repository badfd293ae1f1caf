Imports System.Windows.Markup

Namespace [Interface].Utilitario

    ''' <summary>
    ''' Extensão de marcação {Localizacao:Recursos_Localizacao Chave}: devolve o texto da chave na língua do
    ''' sistema. Um texto posto nos recursos da aplicação com a mesma chave (sys:String) tem precedência; uma
    ''' chave sem texto volta como a própria chave, para ficar visível na tela.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(String))>
    Public Class Recursos_Localizacao
        Inherits MarkupExtension

        Private Shared ReadOnly Textos As New Dictionary(Of String, String) From {
            {"Login_S9_MSG4", "Enviar NF-e"},
            {"Tela_Enviar_Nota_S028", "Enviar NFC-e"},
            {"Tela_Recebimento_Avulso_Voltar", "Voltar"}
        }

        Public Sub New()
        End Sub

        Public Sub New(Chave As String)
            Me.Chave = Chave
        End Sub

        <ConstructorArgument("Chave")>
        Public Property Chave As String

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Texto(Chave)
        End Function

        ''' <summary>O texto da chave (recursos da aplicação, depois a tabela interna, depois a própria chave).</summary>
        Public Shared Function Texto(Chave As String) As String
            If String.IsNullOrEmpty(Chave) Then Return ""
            If Application.Current IsNot Nothing Then
                Dim Recurso = TryCast(Application.Current.TryFindResource(Chave), String)
                If Recurso IsNot Nothing Then Return Recurso
            End If
            Dim Valor As String = Nothing
            If Textos.TryGetValue(Chave, Valor) Then Return Valor
            Return Chave
        End Function

    End Class

End Namespace
