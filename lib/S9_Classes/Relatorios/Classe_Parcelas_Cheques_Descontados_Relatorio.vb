Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the cheques and instalments sent to a bank or supplier: discounted (Aberto_Descontado, DESCONTADO) or,
''' for the custody report, in custody (EM_CUSTODIA), to pay or to receive, of the branch (required), customer and
''' supplier of the discount or custody chosen (all when none), issued or due in the period, by number or date;
''' the cancelled ones only when asked.
''' </summary>
Public Class Classe_Parcelas_Cheques_Descontados_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public Sub New(Somente_Custodia_De_Cheques As Boolean)
        Me.Somente_Custodia_De_Cheques = Somente_Custodia_De_Cheques
        ' The branch the program works for comes chosen.
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing Then Exit Sub
        Detalhe_Filial.Valor_Salvar = Filial.Ordem
        Detalhe_Filial.Valor_Chave = Filial.Codigo
        Detalhe_Filial.Valor_Detalhe = Filial.Nome
    End Sub

    Public ReadOnly Property Somente_Custodia_De_Cheques As Boolean

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>0: to pay; 1: to receive (the order of the screen's box).</summary>
    Public Property Tipo As Integer
    ''' <summary>0: the period is of issue; 1: of due date.</summary>
    Public Property Data_De As Integer
    ''' <summary>0: by number; 1: by date.</summary>
    Public Property Ordem As Integer
    Public Property Mostrar_Canceladas As Boolean

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Parcela_Descontada)


    ''' <summary>The situations the report reads.</summary>
    Public Shared Function Situacoes(Somente_Custodia As Boolean) As List(Of String)
        If Somente_Custodia Then Return New List(Of String) From {Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.EM_CUSTODIA)}
        Return New List(Of String) From {Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Aberto_Descontado), Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.DESCONTADO)}
    End Function

    ''' <summary>
    ''' Validates the period and the branch and reads the lines (with Contas, only those of the accounts of these keys: a
    ''' batch's bordereau); Pesquisa_Concluida tells the end (or the error of the reading).
    ''' </summary>
    Public Sub Pesquisar_Parcelas_Cheques(Optional Contas As IEnumerable(Of Integer) = Nothing)
        Validar_Periodo()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Dim Erro As Exception = Nothing
        Try
            Dim Lidas = Situacoes(Somente_Custodia_De_Cheques)
            Dim Pagar_Receber_Codigo = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Tipo = 1, Pagar_Receber.Receber, Pagar_Receber.Pagar))
            Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
            Dim Inicio = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
            Dim Por_Vencimento = Data_De = 1, Canceladas = Mostrar_Canceladas
            Dim Todas = Contas Is Nothing, Enviadas = If(Contas, Enumerable.Empty(Of Integer)()).ToList()
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Consulta = From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                               Join P In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals P.Ordem
                               Join F In Contexto.Set(Of Cli_For)() On C.Ordem_Fornecedor_Custodia_Desconto Equals F.Ordem
                               Where Lidas.Contains(C.Situacao) AndAlso C.Pagar_Receber = Pagar_Receber_Codigo AndAlso C.Ordem_Filial = Filial AndAlso
                                     (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente) AndAlso (Fornecedor = 0 OrElse C.Ordem_Fornecedor_Custodia_Desconto = Fornecedor) AndAlso
                                     (Canceladas OrElse Not C.Data_Cancelamento.HasValue) AndAlso (Todas OrElse Enviadas.Contains(C.Ordem)) AndAlso
                                     If(Por_Vencimento, C.Data_Vencimento >= Inicio AndAlso C.Data_Vencimento < Ate, C.Data_Emissao >= Inicio AndAlso C.Data_Emissao < Ate)
                               Select New Linha_Parcela_Descontada With {.Numero = C.Cheque_Numero, .Cliente = P.Nome, .Fornecedor = F.Nome,
                                                                         .Data_Emissao = C.Data_Emissao, .Data_Vencimento = C.Data_Vencimento,
                                                                         .Situacao = C.Situacao, .Valor_Total = C.Valor_Total}
                Linhas = Consulta.ToList()
            End Using
            Linhas = If(Ordem = 1, Linhas.OrderBy(Function(L) If(Por_Vencimento, L.Data_Vencimento, L.Data_Emissao)).ThenBy(Function(L) L.Numero),
                        Linhas.OrderBy(Function(L) L.Numero)).ToList()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio(If(Somente_Custodia_De_Cheques, "Cheques Custodiados", "Cheques e Parcelas Descontados"))
        Layout.Coluna("Numero", "Número").Coluna("Cliente", "Cliente").Coluna("Fornecedor", If(Somente_Custodia_De_Cheques, "Custódia", "Desconto")).
            Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").Coluna("Valor_Total", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio(If(Data_De = 1, "Vencimento", "Emissão")) With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Tipo", If(Tipo = 1, "Recebimento", "Pagamento"))
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
