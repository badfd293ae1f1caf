''' <summary>
''' What the employee may do with the branches a card administrator is accepted in (screen Tela_Cartoes): add,
''' edit, copy and remove them.
''' </summary>
Public Class Permissoes_Administradora_Cartoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Cartoes", Ordem_Funcionario, "PODE_GRAVAR_FILIAL_HABILITADA_CARTOES", "PODE_EDITAR_FILIAL_HABILITADA_CARTOES",
                   "PODE_COPIAR_FILIAL_HABILITADA_CARTOES", "PODE_REMOVER_FILIAL_HABILITADA_CARTOES")
    End Sub

    Public ReadOnly Property PODE_GRAVAR_FILIAL_HABILITADA_CARTOES As Boolean
        Get
            Return Valor_Boolean("PODE_GRAVAR_FILIAL_HABILITADA_CARTOES")
        End Get
    End Property

    Public ReadOnly Property PODE_EDITAR_FILIAL_HABILITADA_CARTOES As Boolean
        Get
            Return Valor_Boolean("PODE_EDITAR_FILIAL_HABILITADA_CARTOES")
        End Get
    End Property

    Public ReadOnly Property PODE_COPIAR_FILIAL_HABILITADA_CARTOES As Boolean
        Get
            Return Valor_Boolean("PODE_COPIAR_FILIAL_HABILITADA_CARTOES")
        End Get
    End Property

    Public ReadOnly Property PODE_REMOVER_FILIAL_HABILITADA_CARTOES As Boolean
        Get
            Return Valor_Boolean("PODE_REMOVER_FILIAL_HABILITADA_CARTOES")
        End Get
    End Property

End Class
