Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The issue of boletos and carnês (screen Tela_Emissao_Boletos_Carnes): the branch, customer and bank account
''' chosen, what the screen prints (Emissao_Boleto: the boletos of accounts, else the carnês of a customer's
''' receivables, Lista_Carnes) and the carnê code printed up to (Ate). Contas_Emitir reads the accounts the slips are
''' printed of, Texto_Boletos the text they carry.
''' </summary>
Public Class Classe_Emissao_Boletos_Carnes_Relatorio
    Inherits BindableBase

    Public Sub New(Tipo_Tela As Tipo_Tela_Emissao_Boleto_Carne)
        Me.Tipo_Tela = Tipo_Tela
    End Sub

    Public ReadOnly Property Tipo_Tela As Tipo_Tela_Emissao_Boleto_Carne

    ''' <summary>True on the boletos of accounts; False on the carnês of receivables.</summary>
    Public ReadOnly Property Emissao_Boleto As Boolean
        Get
            Return Tipo_Tela = Tipo_Tela_Emissao_Boleto_Carne.Tela_Boletos_Contas
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Carnes As New List(Of Linha_Carne_Codigo_Barras)

    ''' <summary>The due period of the accounts printed (each end counts only when given).</summary>
    Public Property Data_De As Date?
    Public Property Data_Ate As Date?

    ''' <summary>The observations and the complementary text the slips carry.</summary>
    Public Property Observacao1 As String
    Public Property Observacao2 As String
    Public Property Observacao3 As String
    Public Property Texto_Complementar As String

    ''' <summary>The text of the slips: the observations and the complementary text given, one a line.</summary>
    Public ReadOnly Property Texto_Boletos As String
        Get
            Return String.Join(vbCrLf, {Observacao1, Observacao2, Observacao3, Texto_Complementar}.Where(Function(T) Not String.IsNullOrWhiteSpace(T)))
        End Get
    End Property

    ''' <summary>
    ''' The open receivables printed (Ordem): boletos on the boletos screen, carnê installments on the other, of the
    ''' branch, customer and bank account chosen (each when chosen) and due in the period, by due date; the carnês
    ''' listed fill Lista_Carnes.
    ''' </summary>
    Public Function Contas_Emitir() As List(Of Integer)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Tipos = If(Emissao_Boleto, New List(Of String) From {Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Boleto)}, Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne())
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        Dim Cliente = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cliente)
        Dim Conta_Bancaria = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Conta_Bancaria)
        Dim Com_De = Data_De.HasValue, Com_Ate = Data_Ate.HasValue
        Dim De = If(Data_De, Date.Today).Date, Ate = If(Data_Ate, Date.Today).Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso (Tipos.Contains(C.Tipo) OrElse Tipos.Contains(C.Tipo_Conta)) AndAlso
                                  (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente) AndAlso
                                  (Conta_Bancaria = 0 OrElse C.Ordem_Conta_Bancaria = Conta_Bancaria) AndAlso
                                  (Not Com_De OrElse C.Data_Vencimento >= De) AndAlso (Not Com_Ate OrElse C.Data_Vencimento < Ate)).
                OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem).ToList()
            Lista_Carnes.Clear()
            If Not Emissao_Boleto Then Lista_Carnes.AddRange(Classe_Emissao_Carne_Codigo_Barras_Relatorio.Montar_Carnes(Contas, Nothing))
            Return Contas.Select(Function(C) C.Ordem).ToList()
        End Using
    End Function

    Private _Ate As String
    ''' <summary>The carnê code the printing goes up to.</summary>
    Public Property Ate As String
        Get
            Return _Ate
        End Get
        Set(value As String)
            SetProperty(_Ate, value)
        End Set
    End Property

    ''' <summary>The code of the last carnê listed (Nothing when none is).</summary>
    Public ReadOnly Property Codigo_Carne_Ate As String
        Get
            Return Lista_Carnes.Select(Function(C) C.Documento).LastOrDefault()
        End Get
    End Property

End Class
