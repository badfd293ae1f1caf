''' <summary>
''' What the employee may do with the e-mails a screen sends (its documents, orders, quotations): send them, change
''' their text and change their header (recipients, subject). The permissions are EMAIL_ENVIAR, EMAIL_ALTERAR and
''' EMAIL_ALTERAR_CABECALHO of the screen; each screen's class names its screen and may override a rule.
''' </summary>
Public Class Permissoes_Email
    Inherits Permissoes

    Public Sub New(Tela As String, Ordem_Funcionario As Integer)
        MyBase.New(Tela, Ordem_Funcionario, "EMAIL_ENVIAR", "EMAIL_ALTERAR", "EMAIL_ALTERAR_CABECALHO")
    End Sub

    Public Overridable ReadOnly Property PERMITE_ENVIAR_EMAIL As Boolean
        Get
            Return Valor_Boolean("EMAIL_ENVIAR")
        End Get
    End Property

    Public Overridable ReadOnly Property PERMITE_ALTERAR_EMAIL As Boolean
        Get
            Return Valor_Boolean("EMAIL_ALTERAR")
        End Get
    End Property

    Public Overridable ReadOnly Property PERMITE_ALTERAR_CABECALHO As Boolean
        Get
            Return Valor_Boolean("EMAIL_ALTERAR_CABECALHO")
        End Get
    End Property

End Class
