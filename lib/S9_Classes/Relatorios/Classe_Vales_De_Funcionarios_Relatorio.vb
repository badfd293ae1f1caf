Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the vouchers (advances) given to employees (View_Funcionarios_Vales): all, the open or the settled ones
''' (Tipo_Vale), of the employee chosen (all when none) and paid by the branch chosen (all when none), whose date of
''' issue, due date or settlement (Filtrado) falls in the period, by employee or by date, with the total of each employee.
''' </summary>
Public Class Classe_Vales_De_Funcionarios_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Property Tipo_Vale As Tipo_Vale_Relatorio
    ''' <summary>0: the period is of issue; 1: of due date; 2: of settlement.</summary>
    Public Property Filtrado As Integer
    ''' <summary>0: by employee; 1: by date.</summary>
    Public Property Ordem As Integer

    ''' <summary>The kinds of the screen's box.</summary>
    Public ReadOnly Property Lista_Tipos As JaltaRio_Funcoes.Lista_Combo = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Tipo_Vale_Relatorio)(GetType(Tipo_Vale_Relatorio))

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Vale_Funcionario)


    ''' <summary>The date of a voucher that the period filters on.</summary>
    Public Shared Function Data_Filtrada(Vale As View_Funcionarios_Vales, Filtrado As Integer) As Date?
        Select Case Filtrado
            Case 1 : Return Vale.Data_Vencimento
            Case 2 : Return Vale.Data_Baixa
            Case Else : Return Vale.Data_Lancamento
        End Select
    End Function

    ''' <summary>The vouchers of the kind whose filtered date falls in the period (days Inicio to Fim).</summary>
    Public Shared Function Escolher(Vales As IEnumerable(Of View_Funcionarios_Vales), Tipo As Tipo_Vale_Relatorio, Filtrado As Integer, Inicio As Date, Fim As Date) As List(Of View_Funcionarios_Vales)
        Return Vales.Where(Function(V) (Tipo = Tipo_Vale_Relatorio.Todos OrElse V.Baixado = (Tipo = Tipo_Vale_Relatorio.Baixados)) AndAlso
                                       Data_Filtrada(V, Filtrado).HasValue AndAlso
                                       Data_Filtrada(V, Filtrado).Value.Date >= Inicio.Date AndAlso Data_Filtrada(V, Filtrado).Value.Date <= Fim.Date).ToList()
    End Function

    ''' <summary>Validates the period and reads the lines; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Vales()
        Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Funcionario = Chave_Filtro(Detalhe_Funcionario), Filial = Chave_Filtro(Detalhe_Filial)
            Dim Inicio = Data_Inicial.Value.Date.AddDays(-1), Ate = Data_Final.Value.Date.AddDays(1)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Contas = Contexto.Set(Of Financeiro_Contas)()
                ' The period is applied again on the lines read (Escolher); here only the vouchers near it are read.
                Dim Lidos = (From V In Contexto.Set(Of View_Funcionarios_Vales)().AsNoTracking()
                             Join F In Contexto.Set(Of Funcionarios)() On V.Ordem_Funcionario Equals F.Ordem
                             Where (Funcionario = 0 OrElse V.Ordem_Funcionario = Funcionario) AndAlso
                                   (Filial = 0 OrElse Contas.Any(Function(C) C.Ordem = V.Ordem_Financeiro_Contas AndAlso C.Ordem_Filial = Filial)) AndAlso
                                   ((V.Data_Lancamento > Inicio AndAlso V.Data_Lancamento < Ate) OrElse (V.Data_Vencimento > Inicio AndAlso V.Data_Vencimento < Ate) OrElse
                                    (V.Data_Baixa > Inicio AndAlso V.Data_Baixa < Ate))
                             Select V, F.Nome).ToList()
                Dim Nomes = Lidos.ToDictionary(Function(L) L.V, Function(L) L.Nome)
                Linhas = Escolher(Lidos.Select(Function(L) L.V), Tipo_Vale, Filtrado, Data_Inicial.Value, Data_Final.Value).
                    Select(Function(V) New Linha_Vale_Funcionario With {.Funcionario = Nomes(V), .Descricao = V.Descricao, .Data_Lancamento = V.Data_Lancamento,
                                                                       .Data_Vencimento = V.Data_Vencimento, .Data_Baixa = V.Data_Baixa,
                                                                       .Descricao_Baixa = V.Descricao_Baixa, .Valor = V.Valor}).ToList()
            End Using
            Linhas = If(Ordem = 1, Linhas.OrderBy(Function(L) L.Data_Lancamento).ThenBy(Function(L) L.Funcionario),
                        Linhas.OrderBy(Function(L) L.Funcionario).ThenBy(Function(L) L.Data_Lancamento)).ToList()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read, a group per employee when by employee.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Vales de Funcionários")
        If Ordem <> 1 Then
            Layout.Campo_Grupo = "Funcionario"
            Layout.Titulo_Grupo = "Funcionário: "
        Else
            Layout.Coluna("Funcionario", "Funcionário")
        End If
        Layout.Coluna("Descricao", "Descrição").Coluna("Data_Lancamento", "Lançamento", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").
            Coluna("Data_Baixa", "Baixa", "dd/MM/yyyy").Coluna("Descricao_Baixa", "Baixado com").Coluna("Valor", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio(Choose(Filtrado + 1, "Lançamento", "Vencimento", "Baixa").ToString()) With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Vales", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipo_Vale))
        Layout.Filtro("Funcionário", Detalhe_Funcionario.Valor_Detalhe)
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
