Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The general financial position of a branch: its open accounts to receive and to pay, overdue, due today and due
''' later (count and value), and, unless Nao_Incluir_Saldo_Filtro, the balance of its active bank accounts.
''' Pesquisar_Financeiro_Geral reads them and raises Terminou_Busca; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Financeiro_Geral_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Receber As String = "Contas a Receber"
    Public Const Pagar As String = "Contas a Pagar"
    Public Const Saldos_Bancarios As String = "Saldos Bancários"

    Public Event Terminou_Busca()

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The code of the current branch, the branch field's default.</summary>
    Public ReadOnly Property Filial_Atual As String
        Get
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Return If(Filial Is Nothing, "", CStr(Filial.Codigo))
        End Get
    End Property

    Public Property Nao_Incluir_Saldo_Filtro As Boolean

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Financeiro_Geral)

    ''' <summary>The open accounts of one kind split into overdue, due today and due later on the day Hoje.</summary>
    Public Shared Function Resumo(Grupo As String, Contas As IEnumerable(Of Financeiro_Contas), Hoje As Date) As List(Of Linha_Financeiro_Geral)
        Dim Linha = Function(Descricao As String, Das As IEnumerable(Of Financeiro_Contas)) New Linha_Financeiro_Geral With {
                        .Grupo = Grupo, .Descricao = Descricao, .Quantidade = Das.Count(), .Valor = Das.Sum(Function(C) C.Valor_Total - C.Valor_Pago)}
        Return New List(Of Linha_Financeiro_Geral) From {
            Linha("Vencidas", Contas.Where(Function(C) C.Data_Vencimento.HasValue AndAlso C.Data_Vencimento.Value.Date < Hoje)),
            Linha("Vencendo hoje", Contas.Where(Function(C) C.Data_Vencimento.HasValue AndAlso C.Data_Vencimento.Value.Date = Hoje)),
            Linha("A vencer", Contas.Where(Function(C) Not C.Data_Vencimento.HasValue OrElse C.Data_Vencimento.Value.Date > Hoje))}
    End Function

    ''' <summary>Reads the branch's position (the branch is required); Terminou_Busca follows.</summary>
    Public Sub Pesquisar_Financeiro_Geral()
        If Detalhe_Filial.Valor_Salvar Is Nothing OrElse CInt(Detalhe_Filial.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Dim Filial = CInt(Detalhe_Filial.Valor_Salvar)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Codigo_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Codigo_Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Dim Lidas As New List(Of Linha_Financeiro_Geral)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Abertas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) C.Ordem_Filial = Filial AndAlso C.Situacao = Aberto).ToList()
            Lidas.AddRange(Resumo(Receber, Abertas.Where(Function(C) C.Pagar_Receber = Codigo_Receber), Date.Today))
            Lidas.AddRange(Resumo(Pagar, Abertas.Where(Function(C) C.Pagar_Receber = Codigo_Pagar), Date.Today))
            If Not Nao_Incluir_Saldo_Filtro Then
                Dim Contas = Contexto.Set(Of Contas_Bancarias)().AsNoTracking().Where(Function(C) C.Ordem_Filial = Filial AndAlso Not C.Inativo).OrderBy(Function(C) C.Nome).ToList()
                Dim Ordens = Contas.Select(Function(C) C.Ordem).ToList()
                Dim Lancamentos = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().AsNoTracking().Where(Function(L) Ordens.Contains(L.Ordem_Conta_Bancaria)).ToList()
                Lidas.AddRange(Classe_Saldos_Bancarios_Relatorio.Saldos(Contas, Lancamentos).
                               Select(Function(S) New Linha_Financeiro_Geral With {.Grupo = Saldos_Bancarios, .Descricao = S.Nome, .Valor = S.Saldo}))
            End If
        End Using
        Linhas = Lidas
        RaiseEvent Terminou_Busca()
    End Sub

    ''' <summary>Prints the lines read, by group with its subtotal.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Financeiro Geral") With {.Campo_Grupo = "Grupo"}
        Layout.Coluna("Descricao", "Descrição").Coluna("Quantidade", "Quantidade", "N0").Coluna("Valor", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Data", Date.Today, "dd/MM/yyyy")
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
