Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The branches a card administrator is accepted in (table Administradoras_Cartao_Filial_Conta): for a range of
''' installments (Parcela_Minima to Parcela_Maxima) the fee (Taxa_Adm % plus Valor_Fixo), the supplier and bank
''' account the administrator pays through, the days it takes to pay the first and the other installments. Lista
''' shows them (View_Administradoras_Cartao_Conta_Filial); Linha is the one being edited.
''' </summary>
Public Class Classe_Administradora_Cartoes_Filial
    Inherits S9Classe_Dados(Of Administradoras_Cartao_Filial_Conta)

    ''' <summary>The most branch ranges one administrator may have.</summary>
    Public Const Maximo_Filiais_Contas As Integer = 99

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Administradoras_Cartao_Filial_Conta)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For, Administradoras_Cartao_Filial_Conta)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Banc As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Administradoras_Cartao_Filial_Conta)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The ranges of the administrator (those written and those added since).</summary>
    Public ReadOnly Property Configuracoes As New List(Of Administradoras_Cartao_Filial_Conta)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overrides Property Linha As Administradoras_Cartao_Filial_Conta
        Get
            Return MyBase.Linha
        End Get
        Set(value As Administradoras_Cartao_Filial_Conta)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Detalhe_Filial.Valor_Salvar = value.Ordem_Filial
            Detalhe_Fornecedor.Valor_Salvar = value.Ordem_Fornecedor
            Detalhe_Conta_Banc.Valor_Salvar = value.Ordem_Conta_Bancaria
        End Set
    End Property

    ''' <summary>Reads the ranges of the administrator Ordem_Administradora into Configuracoes and Lista.</summary>
    Public Sub Carregar(Ordem_Administradora As Integer)
        Configuracoes.Clear()
        If Ordem_Administradora <> 0 Then
            Configuracoes.AddRange(Contexto_Lista.Set(Of Administradoras_Cartao_Filial_Conta)().Where(Function(C) C.Ordem_Administradora_Cartao = Ordem_Administradora).ToList())
        End If
        Atualizar_Lista()
    End Sub

    ''' <summary>Shows Configuracoes in Lista, with the names of branch, supplier and bank account.</summary>
    Public Sub Atualizar_Lista()
        Inicia_Lista_Nao_Editavel(Configuracoes.OrderBy(Function(C) C.Ordem_Filial).ThenBy(Function(C) C.Parcela_Minima).Select(
            Function(C) New View_Administradoras_Cartao_Conta_Filial With {
                .Ordem = C.Ordem, .Ordem_Administradora_Cartao = C.Ordem_Administradora_Cartao, .Ordem_Filial = C.Ordem_Filial,
                .Parcela_Minima = C.Parcela_Minima, .Parcela_Maxima = C.Parcela_Maxima, .Taxa_Adm = C.Taxa_Adm, .Valor_Fixo = C.Valor_Fixo,
                .Ordem_Fornecedor = C.Ordem_Fornecedor, .Ordem_Conta_Bancaria = C.Ordem_Conta_Bancaria, .Baixa_Automatica = C.Baixa_Automatica,
                .Dias_Pagar_Primeira_Parc = C.Dias_Pagar_Primeira_Parc, .Dias_Pagar_Demais_Parc = C.Dias_Pagar_Demais_Parc,
                .Inativa = C.Inativa, .Bloqueado = C.Bloqueado}))
    End Sub

    ''' <summary>Starts a new range of the administrator given, in the current branch.</summary>
    Public Overloads Sub Nova_Linha(Administradora As Administradoras_Cartao)
        MyBase.Nova_Linha()
        Linha.Ordem_Administradora_Cartao = If(Administradora Is Nothing, 0, Administradora.Ordem)
        Linha.Parcela_Minima = 1
        Linha.Parcela_Maxima = 1
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Linha = Linha
    End Sub

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>
    ''' Raises the exception of the first rule the range breaks: the administrator written, a branch, installments
    ''' from 1 with the most not below the least, a supplier and a bank account (Campo_Obrigatorio_Branco or
    ''' Campo_Incorreto), a range of the same branch overlapping another (Valor_Ja_Esta_na_Lista, field Parcelas),
    ''' more ranges than allowed (Quantidade_Maxima_Itens_Lista).
    ''' </summary>
    Public Shared Sub Validar(Configuracao As Administradoras_Cartao_Filial_Conta, Outras As IEnumerable(Of Administradoras_Cartao_Filial_Conta))
        If Configuracao.Ordem_Administradora_Cartao = 0 Then Throw New Campo_Obrigatorio_Branco("Código Cartão", "Grave o cartão antes de habilitar filiais.")
        If Configuracao.Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Configuracao.Parcela_Minima < 1 Then Throw New Campo_Obrigatorio_Branco("Parcela Mínima")
        If Configuracao.Parcela_Maxima < 1 Then Throw New Campo_Obrigatorio_Branco("Parcela Máxima")
        If Configuracao.Parcela_Maxima < Configuracao.Parcela_Minima Then
            Throw New Campo_Incorreto("Parcela Mínima", "A parcela mínima não pode ser maior que a parcela máxima.")
        End If
        If Configuracao.Ordem_Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
        If Configuracao.Ordem_Conta_Bancaria = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
        Dim Demais = Outras.Where(Function(O) O IsNot Configuracao AndAlso (O.Ordem = 0 OrElse O.Ordem <> Configuracao.Ordem)).ToList()
        If Demais.Any(Function(O) O.Ordem_Filial = Configuracao.Ordem_Filial AndAlso
                                  O.Parcela_Minima <= Configuracao.Parcela_Maxima AndAlso Configuracao.Parcela_Minima <= O.Parcela_Maxima) Then
            Throw New Valor_Ja_Esta_na_Lista("Parcelas", "Esta filial já tem uma configuração para estas parcelas.")
        End If
        If Demais.Count + 1 > Maximo_Filiais_Contas Then Throw New Quantidade_Maxima_Itens_Lista("Filiais Contas", Maximo_Filiais_Contas)
    End Sub

    ''' <summary>
    ''' The range of the branch that holds a sale in Parcelas installments (active and not blocked), or Nothing when
    ''' the administrator is not accepted there for that many installments.
    ''' </summary>
    Public Shared Function Configuracao_Para(Configuracoes As IEnumerable(Of Administradoras_Cartao_Filial_Conta), Ordem_Filial As Integer, Parcelas As Integer) As Administradoras_Cartao_Filial_Conta
        Return Configuracoes.FirstOrDefault(Function(C) C.Ordem_Filial = Ordem_Filial AndAlso Not C.Inativa AndAlso Not C.Bloqueado AndAlso
                                                        C.Parcela_Minima <= Parcelas AndAlso Parcelas <= C.Parcela_Maxima)
    End Function

    ''' <summary>Checks the range being edited against the others (Validar) and keeps it in Configuracoes.</summary>
    Public Sub Confirmar_Linha()
        Linha.Ordem_Filial = Ordem(Detalhe_Filial)
        Linha.Ordem_Fornecedor = Ordem(Detalhe_Fornecedor)
        Linha.Ordem_Conta_Bancaria = Ordem(Detalhe_Conta_Banc)
        Validar(Linha, Configuracoes)
        Gravar_Linha()
        If Not Configuracoes.Contains(Linha) Then
            Configuracoes.RemoveAll(Function(C) C.Ordem <> 0 AndAlso C.Ordem = Linha.Ordem)
            Configuracoes.Add(Linha)
        End If
        Atualizar_Lista()
    End Sub

    ''' <summary>Deletes the range Ordem (written when the list is).</summary>
    Public Sub Remove_Filial(Ordem_Configuracao As Integer)
        For Each Configuracao In Configuracoes.Where(Function(C) C.Ordem = Ordem_Configuracao).ToList()
            Configuracoes.Remove(Configuracao)
            Dim Conjunto = Contexto_Lista.Set(Of Administradoras_Cartao_Filial_Conta)()
            Dim Gravada = Conjunto.Find(Ordem_Configuracao)
            If Gravada IsNot Nothing Then Conjunto.Remove(Gravada)
        Next
        Atualizar_Lista()
    End Sub

End Class
