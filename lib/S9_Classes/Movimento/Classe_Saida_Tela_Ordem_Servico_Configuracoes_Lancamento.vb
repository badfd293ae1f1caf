Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the service order entry screen: those of the service order screens with the
''' group of users whose members are offered when an order is scheduled (Detalhe_Grupo_Funcionario,
''' kept in ORDEM_GRUPO_FUNCIONARIO_PADRAO).
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento
    Inherits Classe_Saida_Tela_Ordem_Servico_Configuracoes

    Public ReadOnly Property Detalhe_Grupo_Funcionario As New Detalhes_Sub_Tabela(Of Grupos_Funcionarios)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New()
        Carregar_Grupo()
    End Sub

    Private Sub Carregar_Grupo()
        If ORDEM_GRUPO_FUNCIONARIO_PADRAO = 0 Then Detalhe_Grupo_Funcionario.Inicializar() Else Detalhe_Grupo_Funcionario.Valor_Salvar = ORDEM_GRUPO_FUNCIONARIO_PADRAO
    End Sub

    ''' <summary>Keeps the group chosen and writes the settings.</summary>
    Public Overrides Sub Salvar_Configuracoes(Optional Aguardar As Boolean = True)
        ORDEM_GRUPO_FUNCIONARIO_PADRAO = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Grupo_Funcionario)
        MyBase.Salvar_Configuracoes(Aguardar)
    End Sub

    ''' <summary>Drops the unsaved changes, the group chosen included.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        MyBase.Cancela_Alteracoes()
        Carregar_Grupo()
    End Sub

End Class
