Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Utilitarios_Dados

''' <summary>
''' The accounts of level 2 of the plan of accounts (table Plano_Contas2), each under a level 1 account
''' (Detalhe_Plano_Contas1, stored in Ordem_Plano_Contas1).
''' </summary>
Public Class Classe_Plano_Contas2
    Inherits Classe_Financeiro_Cadastro_Base(Of Plano_Contas2)

    Public ReadOnly Property Detalhe_Plano_Contas1 As New Detalhes_Sub_Tabela(Of Plano_Contas1, Plano_Contas2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Overrides Property Linha As Plano_Contas2
        Get
            Return MyBase.Linha
        End Get
        Set(value As Plano_Contas2)
            MyBase.Linha = value
            Detalhe_Plano_Contas1.Valor_Salvar = If(value Is Nothing, 0, value.Ordem_Plano_Contas1)
        End Set
    End Property

    ''' <summary>Writes the row with the level 1 account chosen in Detalhe_Plano_Contas1.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then Linha.Ordem_Plano_Contas1 = CInt(Val(Detalhe_Plano_Contas1.Valor_Salvar))
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>The code, the name and the level 1 account are required.</summary>
    Protected Overrides Sub Validar_Obrigatorios()
        MyBase.Validar_Obrigatorios()
        If Linha.Ordem_Plano_Contas1 = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Plano de Contas Nível 1")
    End Sub

    ''' <summary>Searches as every register does; each account listed shows the code and name of its level 1 account.</summary>
    Public Overrides Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing, Optional Pagina As Integer = 0, Optional Atualizar As Boolean = False,
                                          Optional Sem_Rastreamento As Boolean = False, Optional Acrescentar As Boolean = False,
                                          Optional Selecionar_Primeira As Boolean = False, Optional Sem_Evento As Boolean = False)
        MyBase.Executa_Pesquisa(Consulta, Pagina, Atualizar, Sem_Rastreamento, Acrescentar, Selecionar_Primeira, Sem_Evento)
        If Lista Is Nothing Then Exit Sub
        Dim Contas = Lista.OfType(Of Plano_Contas2)().ToList()
        Dim Ordens = Contas.Select(Function(P) P.Ordem_Plano_Contas1).Distinct().ToList()
        Dim Niveis1 = Contexto_Lista.Set(Of Plano_Contas1)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToDictionary(Function(P) P.Ordem)
        For Each Conta In Contas.Where(Function(P) Niveis1.ContainsKey(P.Ordem_Plano_Contas1))
            Conta.Codigo_Plano_Contas1 = Niveis1(Conta.Ordem_Plano_Contas1).Codigo
            Conta.Nome_Plano_Contas1 = Niveis1(Conta.Ordem_Plano_Contas1).Nome
        Next
    End Sub

End Class
