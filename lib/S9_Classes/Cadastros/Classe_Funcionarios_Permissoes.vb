''' <summary>
''' What the employee may see in the employees register (screen Tela_Funcionarios): each tab of the register is shown
''' only with its permission.
''' </summary>
Public Class Classe_Funcionarios_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Funcionarios", Ordem_Funcionario)
    End Sub

    Public ReadOnly Property ABA_ADICIONAIS As Boolean
        Get
            Return Valor_Boolean("ABA_ADICIONAIS")
        End Get
    End Property

    Public ReadOnly Property ABA_COMISSAO As Boolean
        Get
            Return Valor_Boolean("ABA_COMISSAO")
        End Get
    End Property

    Public ReadOnly Property ABA_DOCUMENTOS As Boolean
        Get
            Return Valor_Boolean("ABA_DOCUMENTOS")
        End Get
    End Property

    Public ReadOnly Property ABA_EMPRESA As Boolean
        Get
            Return Valor_Boolean("ABA_EMPRESA")
        End Get
    End Property

    Public ReadOnly Property ABA_FILIAIS As Boolean
        Get
            Return Valor_Boolean("ABA_FILIAIS")
        End Get
    End Property

    Public ReadOnly Property ABA_FOTOS As Boolean
        Get
            Return Valor_Boolean("ABA_FOTOS")
        End Get
    End Property

    Public ReadOnly Property ABA_OPERACOES As Boolean
        Get
            Return Valor_Boolean("ABA_OPERACOES")
        End Get
    End Property

    Public ReadOnly Property ABA_PESSOAIS As Boolean
        Get
            Return Valor_Boolean("ABA_PESSOAIS")
        End Get
    End Property

    Public ReadOnly Property ABA_SEGURANCA As Boolean
        Get
            Return Valor_Boolean("ABA_SEGURANCA")
        End Get
    End Property

    Public ReadOnly Property ABA_SITUACOES_OS As Boolean
        Get
            Return Valor_Boolean("ABA_SITUACOES_OS")
        End Get
    End Property

    Public ReadOnly Property ABA_TABELAS As Boolean
        Get
            Return Valor_Boolean("ABA_TABELAS")
        End Get
    End Property

    Public ReadOnly Property ABA_PERMISSOES As Boolean
        Get
            Return Valor_Boolean("ABA_PERMISSOES")
        End Get
    End Property

    Public ReadOnly Property ABA_CAIXAS As Boolean
        Get
            Return Valor_Boolean("ABA_CAIXAS")
        End Get
    End Property

    Public ReadOnly Property ABA_HISTORICO As Boolean
        Get
            Return Valor_Boolean("ABA_HISTORICO")
        End Get
    End Property

End Class
