Imports System.IO
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Purchases against sales of a branch (a bar chart and its report): what the branch's entry and
''' exit movements (not deleted) came to in each of the eight months from Mes/Ano.
''' </summary>
Public Class Classe_Relatorio_Comparativo_Vendas_Compras
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Meses As Integer = 8

    Private _Mes As Integer = Date.Today.Month
    Private _Ano As Integer = Date.Today.Year

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The months read by Gerar_Grafico that had movements.</summary>
    Public Property Lista As New List(Of Item_Relatorio_Comparativo_Vendas_Compras)

    ''' <summary>The months offered, each by its number (Value) and its name (Display).</summary>
    Public ReadOnly Property Lista_Meses As IList = Enumerable.Range(1, 12).Select(Function(M) New With {.Value = M, .Display = S9_Funcoes.Classe_Extenso.Mes_por_Extenso(M)}).ToList()

    Public Property Mes As Integer
        Get
            Return _Mes
        End Get
        Set(value As Integer)
            If SetProperty(_Mes, value) Then Envia_Propriedade_Alterada(NameOf(Data_Inicial))
        End Set
    End Property

    Public Property Ano As Integer
        Get
            Return _Ano
        End Get
        Set(value As Integer)
            If SetProperty(_Ano, value) Then Envia_Propriedade_Alterada(NameOf(Data_Inicial))
        End Set
    End Property

    ''' <summary>The first day of the first month of the chart (Nothing while month or year is not valid).</summary>
    Public ReadOnly Property Data_Inicial As Date?
        Get
            If Mes < 1 OrElse Mes > 12 OrElse Ano < 1900 Then Return Nothing
            Return New Date(Ano, Mes, 1)
        End Get
    End Property

    ''' <summary>The months' purchase (entries of a purchase operation, Tipos_Compra) and exit totals from the movements (value and date of each), by month.</summary>
    Public Shared Function Totalizar(Movimentos As IEnumerable(Of Movimento), Codigo_Entrada As String, Codigo_Saida As String) As List(Of Item_Relatorio_Comparativo_Vendas_Compras)
        Return (From M In Movimentos Where M.Data.HasValue
                Group M By M.Data.Value.Year, M.Data.Value.Month Into Do_Mes = Group
                Order By Year, Month
                Select New Item_Relatorio_Comparativo_Vendas_Compras With {
                    .Ano = Year, .Mes = Month,
                    .Valor_Entrada = Do_Mes.Where(Function(X) X.Entrada_Saida = Codigo_Entrada AndAlso Classe_Ultima_Compra_Relatorio.Tipos_Compra.Contains(X.Tipo_Operacao)).Sum(Function(X) X.Preco_Final_Somado),
                    .Valor_Saida = Do_Mes.Where(Function(X) X.Entrada_Saida = Codigo_Saida).Sum(Function(X) X.Preco_Final_Somado)}).ToList()
    End Function

    ''' <summary>Reads the eight months of the branch; Pesquisa_Concluida follows (with the error, if any). Branch and a valid month required.</summary>
    Public Sub Gerar_Grafico()
        Dim Filial = If(Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar), 0, CInt(Detalhe_Filial.Valor_Salvar))
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Mês", "Escolha o mês e o ano iniciais.")
        Dim Erro As Exception = Nothing
        Try
            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Inicio = Data_Inicial.Value, Fim = Data_Inicial.Value.AddMonths(Meses)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Movimentos = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                    Where(Function(M) M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso
                                      (M.Entrada_Saida = Entrada OrElse M.Entrada_Saida = Saida) AndAlso M.Data >= Inicio AndAlso M.Data < Fim).ToList()
                Lista = Totalizar(Movimentos, Entrada, Saida)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>
    ''' Opens the report of the chart's bars (rows with Mes, Ano, Entrada and Saida, as the screen
    ''' built them), with the picture of the chart at its top.
    ''' </summary>
    Public Sub Abrir_Relatorio(Imagem_Grafico As System.Drawing.Image, Barras As IEnumerable)
        Dim Layout As New Modelo_Relatorio("Comparativo de Compras e Vendas")
        Layout.Coluna("Mes", "Mês").Coluna("Ano", "Ano").Coluna("Entrada", "Compras", "N2", True).Coluna("Saida", "Vendas", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        If Imagem_Grafico IsNot Nothing Then
            Dim Arquivo = Path.Combine(Path.GetTempPath(), "Comparativo_Vendas_Compras_" & Guid.NewGuid().ToString("N") & ".png")
            Imagem_Grafico.Save(Arquivo, System.Drawing.Imaging.ImageFormat.Png)
            Layout.Imagem.Caminho = Arquivo
            Layout.Imagem.Size = New System.Drawing.SizeF(Imagem_Grafico.Width / 96.0F, Imagem_Grafico.Height / 96.0F)
        End If
        Relatorio.Abrir(Barras, Layout)
    End Sub

End Class
