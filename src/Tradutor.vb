Imports System.Windows
Imports System.Windows.Markup

Namespace Global.Resources

    ''' <summary>
    ''' The text of a key in markup ({AC:Tradutor Chave=...}): the string the application's resources hold under the
    ''' key; when they hold none, the key itself with its underscores as spaces.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(String))>
    Public Class Tradutor
        Inherits MarkupExtension

        Public Sub New()
        End Sub

        Public Sub New(Chave As String)
            Me.Chave = Chave
        End Sub

        Public Property Chave As String

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            If String.IsNullOrEmpty(Chave) Then Return ""
            Dim Texto = If(Application.Current Is Nothing, Nothing, TryCast(Application.Current.TryFindResource(Chave), String))
            Return If(Texto, Chave.Replace("_", " "))
        End Function

    End Class

End Namespace
