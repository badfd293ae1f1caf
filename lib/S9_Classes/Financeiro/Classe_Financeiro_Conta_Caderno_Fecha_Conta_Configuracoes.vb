Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the close of the tab accounts (screen Tela_Conta_Caderno_Fecha_Conta_Configuracoes), kept per
''' branch: the chart of accounts, the exit operation and the bank account the close starts with.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Fecha_Conta_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Saida As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), 0,
                   "Conta_Caderno_Fecha_Conta", "", Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9))
        For Each Par In Campos()
            Dim Campo = Par.Key, Detalhe = Par.Value
            Ler_Campo(Campo, Detalhe)
            AddHandler Detalhe.Valor_SalvarChanged, Sub() Valor_Campo(Campo) = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe)
        Next
    End Sub

    ''' <summary>Each stored field with the field it sets.</summary>
    Public Function Campos() As Dictionary(Of String, Detalhes_Sub_Tabela)
        Return New Dictionary(Of String, Detalhes_Sub_Tabela) From {
            {"Ordem_Plano_Contas3", Detalhe_Plano_Contas3}, {"Ordem_Operacao_Saida", Detalhe_Operacao_Saida}, {"Ordem_Conta_Bancaria", Detalhe_Conta_Bancaria}}
    End Function

    Private Sub Ler_Campo(Campo As String, Detalhe As Detalhes_Sub_Tabela)
        Dim Ordem = Valor_Campo_Tipado(Campo, 0)
        Detalhe.Valor_Salvar = If(Ordem = 0, Nothing, CObj(Ordem))
    End Sub

    ''' <summary>Drops the changes not written: new settings are taken out, changed ones read again.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        For Each Entrada In Contexto_Lista.ChangeTracker.Entries(Of Configuracoes_Filtros)().ToList()
            Select Case Entrada.State
                Case Entity.EntityState.Added
                    Lista.Remove(Entrada.Entity)
                    Entrada.State = Entity.EntityState.Detached
                Case Entity.EntityState.Modified
                    Entrada.Reload()
            End Select
        Next
        For Each Par In Campos()
            Ler_Campo(Par.Key, Par.Value)
        Next
    End Sub

    ''' <summary>Writes the settings.</summary>
    Public Sub Salvar_Configuracoes()
        Gravar_Lista()
    End Sub

End Class
