Imports System.Windows
Public Class UC_Funcionarios_Seguranca_Nova_Versao
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada a InitializeComponent().


    End Sub
End Class
Public Class Troca_Template_Seguranca
    Inherits Controls.DataTemplateSelector

    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate


        ' Returns no template for a null item or one whose runtime type is exactly Segurancas; a
        ' subclass does not match and falls through to the base selector.
        If item Is Nothing OrElse item.GetType = GetType(S9_Classe_Dados.Segurancas) Then Return Nothing

        Dim Seguranca As S9_Classe_Dados.Segurancas = item

        Return MyBase.SelectTemplate(item, container)

    End Function


End Class
