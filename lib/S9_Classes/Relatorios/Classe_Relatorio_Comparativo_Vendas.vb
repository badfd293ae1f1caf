Imports System.IO
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Comparison of the sales of branches in a period (a pie chart and its report): the branches are
''' typed by code in Lista_Filiais_Completo (or picked in Detalhe_Filial, which adds the code);
''' Lista_Filiais shows them by name. Lista holds what each branch sold; Lista_Final the slices of
''' the chart, the largest first, at most Divisoes of them, the smaller ones summed up in "Outras".
''' </summary>
Public Class Classe_Relatorio_Comparativo_Vendas
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Lista_Filiais_Completo As String = ""
    Private _Lista_Filiais As String = ""
    Private _Data_Inicial As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Private _Data_Final As Date? = Date.Today
    Private _Divisoes As Integer = 5
    Private _Lista_Filiais_Validacao As String = ""
    Private _Data_Inicial_Validacao As String = ""
    Private _Data_Final_Validacao As String = ""
    Private _Divisoes_Validacao As String = ""
    Private ReadOnly _Filiais As New List(Of Filiais)

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Private WithEvents _Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
        Get
            Return _Detalhe_Filial
        End Get
    End Property

    ''' <summary>What each branch sold (Pesquisar), in the order typed.</summary>
    Public Property Lista As New List(Of Item_Relatorio_Comparativo_Vendas)
    ''' <summary>The slices of the chart (Processa_Lista_Grafico).</summary>
    Public Property Lista_Final As New List(Of Item_Relatorio_Comparativo_Vendas)

    ''' <summary>The codes of the branches compared, separated by commas, semicolons or spaces.</summary>
    Public Property Lista_Filiais_Completo As String
        Get
            Return _Lista_Filiais_Completo
        End Get
        Set(value As String)
            If SetProperty(_Lista_Filiais_Completo, If(value, "")) Then Ler_Filiais()
        End Set
    End Property

    ''' <summary>The branches of the codes typed, one "code - name" a line.</summary>
    Public Property Lista_Filiais As String
        Get
            Return _Lista_Filiais
        End Get
        Set(value As String)
            SetProperty(_Lista_Filiais, value)
        End Set
    End Property

    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    ''' <summary>The number of slices of the chart.</summary>
    Public Property Divisoes As Integer
        Get
            Return _Divisoes
        End Get
        Set(value As Integer)
            SetProperty(_Divisoes, value)
        End Set
    End Property

    ''' <summary>The message of the last check of each field ("" when it passed).</summary>
    Public Property Lista_Filiais_Validacao As String
        Get
            Return _Lista_Filiais_Validacao
        End Get
        Set(value As String)
            SetProperty(_Lista_Filiais_Validacao, value)
        End Set
    End Property

    Public Property Data_Inicial_Validacao As String
        Get
            Return _Data_Inicial_Validacao
        End Get
        Set(value As String)
            SetProperty(_Data_Inicial_Validacao, value)
        End Set
    End Property

    Public Property Data_Final_Validacao As String
        Get
            Return _Data_Final_Validacao
        End Get
        Set(value As String)
            SetProperty(_Data_Final_Validacao, value)
        End Set
    End Property

    Public Property Divisoes_Validacao As String
        Get
            Return _Divisoes_Validacao
        End Get
        Set(value As String)
            SetProperty(_Divisoes_Validacao, value)
        End Set
    End Property

    ''' <summary>The codes of a text of codes, in their order, each once.</summary>
    Public Shared Function Codigos(Texto As String) As List(Of String)
        Return If(Texto, "").Split({","c, ";"c, " "c, ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(C) C.Trim()).Distinct().ToList()
    End Function

    ''' <summary>A branch picked in the search is added to the codes typed.</summary>
    Private Sub Filial_Escolhida() Handles _Detalhe_Filial.Valor_SalvarChanged
        Dim Codigo = Convert.ToString(Detalhe_Filial.Valor_Chave)
        If String.IsNullOrWhiteSpace(Codigo) OrElse Codigos(Lista_Filiais_Completo).Contains(Codigo) Then Exit Sub
        Lista_Filiais_Completo = String.Join(", ", Codigos(Lista_Filiais_Completo).Concat({Codigo}))
    End Sub

    ''' <summary>Finds the branches of the codes typed and lists them by name.</summary>
    Private Sub Ler_Filiais()
        Dim Lidos = Codigos(Lista_Filiais_Completo)
        _Filiais.Clear()
        If Lidos.Count > 0 Then
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Achadas = Contexto.Set(Of Filiais)().AsNoTracking().Where(Function(F) Lidos.Contains(F.Codigo)).ToList()
                _Filiais.AddRange(Lidos.Select(Function(C) Achadas.FirstOrDefault(Function(F) F.Codigo = C)).Where(Function(F) F IsNot Nothing))
            End Using
        End If
        Lista_Filiais = String.Join(Environment.NewLine, Lidos.Select(Function(C)
                                                                        Dim Filial = _Filiais.FirstOrDefault(Function(F) F.Codigo = C)
                                                                        Return C & " - " & If(Filial Is Nothing, "(não encontrada)", Filial.Nome)
                                                                    End Function))
    End Sub

    ''' <summary>
    ''' Branches (all of the codes found), dates and number of slices required; the final date not
    ''' before the first. The message of each field is kept in its _Validacao property.
    ''' </summary>
    Public Sub Validar()
        Lista_Filiais_Validacao = "" : Data_Inicial_Validacao = "" : Data_Final_Validacao = "" : Divisoes_Validacao = ""
        Dim Erro As Exception = Nothing
        If _Filiais.Count = 0 Then
            Erro = New Campo_Obrigatorio_Branco("Filial", "Informe ao menos uma filial.")
            Lista_Filiais_Validacao = Erro.Message
        ElseIf _Filiais.Count <> Codigos(Lista_Filiais_Completo).Count Then
            Erro = New Campo_Incorreto("Filial Acesso", "Há código de filial que não existe na lista.")
            Lista_Filiais_Validacao = Erro.Message
        ElseIf Not Data_Inicial.HasValue Then
            Erro = New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
            Data_Inicial_Validacao = Erro.Message
        ElseIf Not Data_Final.HasValue Then
            Erro = New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
            Data_Final_Validacao = Erro.Message
        ElseIf Data_Final.Value.Date < Data_Inicial.Value.Date Then
            Erro = New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
            Data_Final_Validacao = Erro.Message
        ElseIf Divisoes <= 0 Then
            Erro = New Campo_Obrigatorio_Branco("Nº de divisões", "Informe o número de divisões do gráfico.")
            Divisoes_Validacao = Erro.Message
        End If
        If Erro IsNot Nothing Then Throw Erro
    End Sub

    ''' <summary>Reads what each branch sold in the period (exit movements not deleted); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Ordens = _Filiais.Select(Function(F) F.Ordem).ToList()
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                    Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                                      M.Data >= Inicio AndAlso M.Data < Fim AndAlso Ordens.Contains(M.Ordem_Filial)).
                    GroupBy(Function(M) M.Ordem_Filial).
                    Select(Function(G) New With {.Filial = G.Key, .Quantidade = G.Count(), .Valor = G.Sum(Function(M) M.Preco_Final_Somado)}).ToList()
                Lista = _Filiais.Select(Function(F)
                                            Dim Venda = Vendas.FirstOrDefault(Function(V) V.Filial = F.Ordem)
                                            Return New Item_Relatorio_Comparativo_Vendas With {.Ordem_Filial = F.Ordem, .Codigo = F.Codigo, .Nome = F.Nome,
                                                                                               .Quantidade = If(Venda Is Nothing, 0, Venda.Quantidade),
                                                                                               .Valor_Vendido = If(Venda Is Nothing, 0D, Venda.Valor)}
                                        End Function).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>
    ''' The slices of the chart from what the branches sold: the largest first, at most Divisoes,
    ''' the last one summing up the others ("Outras") when there are more; each with its share.
    ''' </summary>
    Public Shared Function Fatias(Itens As IEnumerable(Of Item_Relatorio_Comparativo_Vendas), Divisoes As Integer) As List(Of Item_Relatorio_Comparativo_Vendas)
        Dim Ordenados = Itens.OrderByDescending(Function(I) I.Valor_Vendido).ToList()
        Dim Resultado As List(Of Item_Relatorio_Comparativo_Vendas)
        If Divisoes <= 0 OrElse Ordenados.Count <= Divisoes Then
            Resultado = Ordenados.Select(Function(I) New Item_Relatorio_Comparativo_Vendas With {.Ordem_Filial = I.Ordem_Filial, .Codigo = I.Codigo, .Nome = I.Nome,
                                                                                                 .Quantidade = I.Quantidade, .Valor_Vendido = I.Valor_Vendido}).ToList()
        Else
            Resultado = Fatias(Ordenados.Take(Divisoes - 1), 0)
            Dim Resto = Ordenados.Skip(Divisoes - 1).ToList()
            Resultado.Add(New Item_Relatorio_Comparativo_Vendas With {.Nome = "Outras", .Quantidade = Resto.Sum(Function(I) I.Quantidade), .Valor_Vendido = Resto.Sum(Function(I) I.Valor_Vendido)})
        End If
        Dim Total = Resultado.Sum(Function(I) I.Valor_Vendido)
        For Each Item In Resultado
            Item.Percentual = If(Total = 0, 0, Math.Round(Item.Valor_Vendido * 100 / Total, 2))
        Next
        Return Resultado
    End Function

    Public Sub Processa_Lista_Grafico()
        Lista_Final = Fatias(Lista, Divisoes)
    End Sub

    ''' <summary>Opens the report of the branches compared, with the picture of the chart at its top.</summary>
    Public Sub Abrir_Relatorio(Imagem_Grafico As System.Drawing.Image)
        Dim Layout As New Modelo_Relatorio("Comparativo de Vendas entre Filiais")
        Layout.Coluna("Codigo", "Filial").Coluna("Nome", "Nome").Coluna("Quantidade", "Vendas", "N0", True).
            Coluna("Valor_Vendido", "Valor Vendido", "N2", True).Coluna("Percentual", "%", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        If Imagem_Grafico IsNot Nothing Then
            Dim Arquivo = Path.Combine(Path.GetTempPath(), "Comparativo_Vendas_" & Guid.NewGuid().ToString("N") & ".png")
            Imagem_Grafico.Save(Arquivo, System.Drawing.Imaging.ImageFormat.Png)
            Layout.Imagem.Caminho = Arquivo
            Layout.Imagem.Size = New System.Drawing.SizeF(Imagem_Grafico.Width / 96.0F, Imagem_Grafico.Height / 96.0F)
        End If
        Relatorio.Abrir(Fatias(Lista, 0), Layout)
    End Sub

End Class
