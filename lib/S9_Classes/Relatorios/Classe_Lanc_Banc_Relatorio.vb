Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the entries of the bank accounts (View_Financeiro_Contas_Bancarias_Lancamentos): all of them, or only the
''' cheques (Tipo_Relatorio Cheques: the entries with a cheque number), of the account chosen (all when none), issued
''' in the period when Procurar_Data, the consolidated and the not consolidated ones as asked; credits and debits apart,
''' by date, a group per account when Mostrar_Contas.
''' </summary>
Public Class Classe_Lanc_Banc_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Conta As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Lancamento
    Public ReadOnly Property Lista_Tipos_Relatorio As New List(Of JaltaRio_Funcoes.Enum_Combo) From {
        New JaltaRio_Funcoes.Enum_Combo(Tipo_Relatorios_Contas.Lancamento, 0, "Lançamentos", Nothing),
        New JaltaRio_Funcoes.Enum_Combo(Tipo_Relatorios_Contas.Cheques, 1, "Cheques", Nothing)}
    ''' <summary>The period applies (else every date).</summary>
    Public Property Procurar_Data As Boolean = True
    Public Property Mostrar_Consolidados As Boolean = True
    Public Property Mostrar_Nao_Consolidados As Boolean = True
    ''' <summary>A group per bank account, with its totals.</summary>
    Public Property Mostrar_Contas As Boolean

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Lancamento_Bancario)

    ''' <summary>The entries of the kind, period and consolidation asked, by account when grouped, then by date.</summary>
    Public Shared Function Escolher(Lancamentos As IEnumerable(Of View_Financeiro_Contas_Bancarias_Lancamentos), Tipo As Tipo_Relatorios_Contas,
                                    Inicio As Date?, Fim As Date?, Consolidados As Boolean, Nao_Consolidados As Boolean, Por_Conta As Boolean) As List(Of Linha_Lancamento_Bancario)
        Dim Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Debito)
        Dim Lista = Lancamentos.Where(Function(L) (Tipo <> Tipo_Relatorios_Contas.Cheques OrElse Not String.IsNullOrWhiteSpace(L.Cheque_Numero)) AndAlso
                                                  (If(L.Consolidado, Consolidados, Nao_Consolidados)) AndAlso
                                                  (Not Inicio.HasValue OrElse (L.Data_Emissao.HasValue AndAlso L.Data_Emissao.Value.Date >= Inicio.Value.Date AndAlso L.Data_Emissao.Value.Date <= Fim.Value.Date))).
            Select(Function(L) New Linha_Lancamento_Bancario With {.Conta = L.Nome_Conta_Bancaria, .Data_Emissao = L.Data_Emissao, .Descricao = L.Descricao,
                                                                   .Documento = If(String.IsNullOrWhiteSpace(L.Cheque_Numero), L.Numero_Documento, L.Cheque_Numero),
                                                                   .Credito = If(L.Credito_Debito = Debito, 0D, L.Valor), .Debito = If(L.Credito_Debito = Debito, L.Valor, 0D),
                                                                   .Consolidado = L.Consolidado})
        Return If(Por_Conta, Lista.OrderBy(Function(L) L.Conta).ThenBy(Function(L) L.Data_Emissao), Lista.OrderBy(Function(L) L.Data_Emissao)).ToList()
    End Function

    ''' <summary>Validates the period (when it applies) and reads the entries; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Lancamentos()
        If Procurar_Data Then Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Conta = CInt(If(Detalhe_Conta.Valor_Salvar, 0))
            Dim Com_Data = Procurar_Data, Inicio = If(Com_Data, Data_Inicial.Value.Date, #1/1/1900#), Ate = If(Com_Data, Data_Final.Value.Date.AddDays(1), #1/1/9999#)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = Contexto.Set(Of View_Financeiro_Contas_Bancarias_Lancamentos)().AsNoTracking().
                    Where(Function(L) (Conta = 0 OrElse L.Ordem_Conta_Bancaria = Conta) AndAlso (Not Com_Data OrElse (L.Data_Emissao >= Inicio AndAlso L.Data_Emissao < Ate))).ToList()
                Linhas = Escolher(Lidos, Tipo_Relatorio, If(Com_Data, Data_Inicial, Nothing), If(Com_Data, Data_Final, Nothing), Mostrar_Consolidados, Mostrar_Nao_Consolidados, Mostrar_Contas)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the entries read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio(If(Tipo_Relatorio = Tipo_Relatorios_Contas.Cheques, "Cheques das Contas Bancárias", "Lançamentos Bancários"))
        If Mostrar_Contas Then
            Layout.Campo_Grupo = "Conta"
            Layout.Titulo_Grupo = "Conta: "
        Else
            Layout.Coluna("Conta", "Conta")
        End If
        Layout.Coluna("Data_Emissao", "Data", "dd/MM/yyyy").Coluna("Documento", "Documento").Coluna("Descricao", "Descrição").
            Coluna("Credito", "Crédito", "N2", True).Coluna("Debito", "Débito", "N2", True).Coluna("Consolidado", "Consolidado")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Procurar_Data Then Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Conta", Detalhe_Conta.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
