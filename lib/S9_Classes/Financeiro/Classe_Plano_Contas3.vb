Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The accounts of level 3 of the plan of accounts (table Plano_Contas3), the ones entries are posted to, each
''' under a level 2 account (Detalhe_Plano_Contas2, stored in Ordem_Plano_Contas2). Built with Rec_Desp ("R" or
''' "D") it works only on the accounts under revenue or expense level 1 accounts.
''' </summary>
Public Class Classe_Plano_Contas3
    Inherits Classe_Financeiro_Cadastro_Base(Of Plano_Contas3)

    Private ReadOnly _Rec_Desp As String

    Public ReadOnly Property Detalhe_Plano_Contas2 As New Detalhes_Sub_Tabela(Of View_Plano_Contas2, Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        Me.New("")
    End Sub

    Public Sub New(Rec_Desp As String)
        _Rec_Desp = If(Rec_Desp, "").Trim().ToUpper()
    End Sub

    Protected Overrides Function Linhas(Contexto As S9DbContext) As IQueryable(Of Plano_Contas3)
        If _Rec_Desp = "" Then Return Contexto.Set(Of Plano_Contas3)()
        Return From P3 In Contexto.Set(Of Plano_Contas3)()
               Join P2 In Contexto.Set(Of Plano_Contas2)() On P3.Ordem_Plano_Contas2 Equals P2.Ordem
               Join P1 In Contexto.Set(Of Plano_Contas1)() On P2.Ordem_Plano_Contas1 Equals P1.Ordem
               Where P1.Rec_Desp = _Rec_Desp
               Select P3
    End Function

    ''' <summary>A new code is free among all level 3 accounts, whatever their kind: the code box finds any of them.</summary>
    Protected Overrides Function Linhas_Codigos(Contexto As S9DbContext) As IQueryable(Of Plano_Contas3)
        Return Contexto.Set(Of Plano_Contas3)()
    End Function

    Public Overrides Property Linha As Plano_Contas3
        Get
            Return MyBase.Linha
        End Get
        Set(value As Plano_Contas3)
            If MyBase.Linha IsNot Nothing Then RemoveHandler MyBase.Linha.PropertyChanged, AddressOf Linha_Alterada
            MyBase.Linha = value
            Detalhe_Plano_Contas2.Valor_Salvar = If(value Is Nothing, 0, value.Ordem_Plano_Contas2)
            If value IsNot Nothing Then AddHandler value.PropertyChanged, AddressOf Linha_Alterada
        End Set
    End Property

    ''' <summary>A level 2 code typed in the row (the basic register's box) is the account chosen, as one picked: its name shows.</summary>
    Private Sub Linha_Alterada(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName <> "Codigo_Plano_Contas2" Then Exit Sub
        Dim Conta = DirectCast(sender, Plano_Contas3)
        Detalhe_Plano_Contas2.Valor_Chave = Conta.Codigo_Plano_Contas2
        Conta.Nome_Plano_Contas2 = Convert.ToString(Detalhe_Plano_Contas2.Valor_Detalhe)
    End Sub

    ''' <summary>
    ''' Writes the row with the level 2 account chosen in Detalhe_Plano_Contas2, the codes and names of that account and of
    ''' its level 1 account (which the plan of accounts report groups by) and the kind (Rec_Desp) of the level 1 account.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then
            Dim Ordem2 = CInt(Val(Detalhe_Plano_Contas2.Valor_Salvar))
            Linha.Ordem_Plano_Contas2 = Ordem2
            Dim Nivel2 = Contexto_Linha.Set(Of Plano_Contas2)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = Ordem2)
            Dim Ordem1 = If(Nivel2 Is Nothing, 0, Nivel2.Ordem_Plano_Contas1)
            Dim Nivel1 = Contexto_Linha.Set(Of Plano_Contas1)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = Ordem1)
            Linha.Codigo_Plano_Contas2 = Nivel2?.Codigo
            Linha.Nome_Plano_Contas2 = Nivel2?.Nome
            Linha.Codigo_Plano_Contas1 = Nivel1?.Codigo
            Linha.Nome_Plano_Contas1 = Nivel1?.Nome
            Linha.Rec_Desp = Nivel1?.Rec_Desp
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>The code, the name and the level 2 account are required.</summary>
    Protected Overrides Sub Validar_Obrigatorios()
        MyBase.Validar_Obrigatorios()
        If Linha.Ordem_Plano_Contas2 = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Plano de Contas Nível 2")
    End Sub

End Class
