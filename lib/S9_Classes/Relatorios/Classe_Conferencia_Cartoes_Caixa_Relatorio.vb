Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Check of what a cash register holds: the card slips (credit, debit and voucher cards) and the cheques still
''' open in the register of the branch chosen (receivable Financeiro_Contas whose Ordem_Caixa is the register), as the
''' screen is opened for (Tipo_Relatorio: Cartoes the cards, Cheques the cheques, Caixa both), listed under their card
''' administrator (the cheques under their own heading) with the subtotal of each. Pesquisar_Cartoes_Cheques reads them
''' and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Conferencia_Cartoes_Caixa_Relatorio
    Inherits BindableBase

    Public Const Grupo_Cheques As String = "Cheques"

    ''' <summary>The register checked: its branch and the register itself (searched among the branch's registers).</summary>
    Public Class Filtro_Caixa
        Inherits BindableBase

        Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
        Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

        Public Sub New()
            AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub()
                                                               Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
                                                               Detalhe_Caixa.Filtro = Function(C) C.Ordem_Filial = Filial
                                                           End Sub
        End Sub
    End Class

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Caixa As New Filtro_Caixa
    Public Property Tipo_Relatorio As Tipo_Relacionamentos_Cheques_Caixa_Cartoes

    ''' <summary>The accounts read by the last search.</summary>
    Public Property Lista As New List(Of Financeiro_Contas)
    ''' <summary>The lines printed, by group.</summary>
    Public Property Linhas As New List(Of Linha_Conferencia_Cartao_Caixa)

    Public Sub New(Tipo_Relatorio As Tipo_Relacionamentos_Cheques_Caixa_Cartoes)
        Me.Tipo_Relatorio = Tipo_Relatorio
    End Sub

    Private Shared Function Codigos(ParamArray Tipos As Tipos_Conta()) As List(Of String)
        Return Tipos.Select(Function(T) Classe_Financeiro_Contas_Filtros_v2.Codigo(T)).ToList()
    End Function

    Private Shared ReadOnly Property Tipos_Cartao As List(Of String)
        Get
            Return Codigos(Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cart_o_de_D_bito, Tipos_Conta.Cart_o_de_Conv_nio)
        End Get
    End Property

    Private Shared ReadOnly Property Tipos_Cheque As List(Of String)
        Get
            Return Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()
        End Get
    End Property

    ''' <summary>The codes (Tipo) of the accounts the report lists: the cards, the cheques or both (Caixa).</summary>
    Public Function Tipos_Listados() As List(Of String)
        Select Case Tipo_Relatorio
            Case Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Cartoes : Return Tipos_Cartao
            Case Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Cheques : Return Tipos_Cheque
            Case Else : Return Tipos_Cartao.Concat(Tipos_Cheque).ToList()
        End Select
    End Function

    ''' <summary>Branch and register required.</summary>
    Public Sub Validar()
        If Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Caixa.Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Caixa.Detalhe_Caixa) = 0 Then Throw New Campo_Obrigatorio_Branco("Caixa", "O campo 'Caixa' deve ser preenchido.")
    End Sub

    ''' <summary>The receivable accounts of the kinds listed still open in the register.</summary>
    Public Function Monta_Query(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Ordem_Caixa = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Caixa.Detalhe_Caixa)
        Dim Tipos = Tipos_Listados()
        Return Contas.Where(Function(C) C.Ordem_Caixa = Ordem_Caixa AndAlso C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso Tipos.Contains(C.Tipo))
    End Function

    ''' <summary>
    ''' The lines of the report: each card under its administrator (its name by Ordem_Administradora_Cartao, else its
    ''' code), each cheque under Grupo_Cheques, the customer's name by Ordem_Cli_For; by group, then due date.
    ''' </summary>
    Public Shared Function Montar_Linhas(Contas As IEnumerable(Of Financeiro_Contas), Administradoras As IDictionary(Of Integer, String),
                                         Clientes As IDictionary(Of Integer, String)) As List(Of Linha_Conferencia_Cartao_Caixa)
        Dim Cheques = Tipos_Cheque
        Dim Nome = Function(Tabela As IDictionary(Of Integer, String), Ordem As Integer, Outro As String) If(Tabela.ContainsKey(Ordem), Tabela(Ordem), Outro)
        Return Contas.Select(Function(C) New Linha_Conferencia_Cartao_Caixa With {
                                 .Grupo = If(Cheques.Contains(C.Tipo), Grupo_Cheques, Nome(Administradoras, C.Ordem_Administradora_Cartao, If(C.Codigo_Administradoras_Cartao, ""))),
                                 .Tipo = Tipo_Da_Conta(C.Tipo), .Cliente = Nome(Clientes, C.Ordem_Cli_For, If(C.Codigo_Cliente, "")),
                                 .Numero = If(Cheques.Contains(C.Tipo), C.Cheque_Numero, C.Cartao_Numero), .Data_Emissao = C.Data_Emissao,
                                 .Data_Vencimento = C.Data_Vencimento, .Valor_Taxa = C.Valor_Taxa, .Valor_Total = C.Valor_Total}).
                      OrderBy(Function(L) L.Grupo = Grupo_Cheques).ThenBy(Function(L) L.Grupo).ThenBy(Function(L) L.Data_Vencimento).ToList()
    End Function

    ''' <summary>The name of the kind of account of a code (the code itself when it names none).</summary>
    Private Shared Function Tipo_Da_Conta(Codigo As String) As String
        For Each Tipo As Tipos_Conta In [Enum].GetValues(GetType(Tipos_Conta))
            If Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo) = Codigo Then Return JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipo)
        Next
        Return Codigo
    End Function

    ''' <summary>Validates the filters and reads what the register holds of the kind asked; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Cartoes_Cheques(Tipo As Tipo_Relacionamentos_Cheques_Caixa_Cartoes)
        Tipo_Relatorio = Tipo
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Lista = Monta_Query(Contexto.Set(Of Financeiro_Contas)().AsNoTracking()).ToList()
                Dim Ordens_Adm = Lista.Select(Function(C) C.Ordem_Administradora_Cartao).Distinct().ToList()
                Dim Ordens_Cli = Lista.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
                Dim Administradoras = Contexto.Set(Of Administradoras_Cartao)().AsNoTracking().Where(Function(A) Ordens_Adm.Contains(A.Ordem)).
                    ToDictionary(Function(A) A.Ordem, Function(A) A.Codigo & " - " & A.Nome)
                Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(P) Ordens_Cli.Contains(P.Ordem)).
                    ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo & " - " & P.Nome)
                Linhas = Montar_Linhas(Lista, Administradoras, Clientes)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read under their group, with the subtotal of each.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Conferência de " & If(Tipo_Relatorio = Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Cartoes, "Cartões",
                                                               If(Tipo_Relatorio = Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Cheques, "Cheques", "Cartões e Cheques")) & " do Caixa")
        Layout.Campo_Grupo = "Grupo"
        Layout.Coluna("Tipo", "Tipo").Coluna("Numero", "Número").Coluna("Cliente", "Cliente").Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").
            Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").Coluna("Valor_Taxa", "Taxa", "N2", True).Coluna("Valor_Total", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Caixa.Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Caixa", Caixa.Detalhe_Caixa.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
