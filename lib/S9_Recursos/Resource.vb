Imports System.Windows.Markup

''' <summary>
''' Extensão de marcação {Recursos:Resource Chave}: devolve o recurso da chave, procurado como um
''' StaticResource (elemento, seus pais e os recursos da aplicação).
''' </summary>
<MarkupExtensionReturnType(GetType(Object))>
Public Class Resource
    Inherits MarkupExtension

    Public Sub New()
    End Sub

    Public Sub New(Chave As Object)
        Me.Chave = Chave
    End Sub

    <ConstructorArgument("Chave")>
    Public Property Chave As Object

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return New StaticResourceExtension(Chave).ProvideValue(serviceProvider)
    End Function

End Class
