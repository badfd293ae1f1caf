Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the currency quotes (table Cotacoes): one quote per currency (Detalhe_Moeda)
''' and date.
''' </summary>
Public Class Classe_Cotacoes
    Inherits S9Classe_Dados(Of Cotacoes)

    ''' <summary>How many quotes the searches of the last quotes list.</summary>
    Public Const Quantidade_Ultimas As Integer = 30

    Private _Detalhe_Moeda As Detalhes_Sub_Tabela(Of Moedas)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    Public ReadOnly Property Nome_Tela As String = "Cotações"

    ''' <summary>The currency of the quote; choosing it sets the row's Ordem_Moeda.</summary>
    Public ReadOnly Property Detalhe_Moeda As Detalhes_Sub_Tabela(Of Moedas)
        Get
            If _Detalhe_Moeda Is Nothing Then
                _Detalhe_Moeda = New Detalhes_Sub_Tabela(Of Moedas)(Conexao, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_Moeda.Valor_SalvarChanged, Sub()
                                                                   If Linha IsNot Nothing Then Linha.Ordem_Moeda = CInt(If(_Detalhe_Moeda.Valor_Salvar, 0))
                                                               End Sub
            End If
            Return _Detalhe_Moeda
        End Get
    End Property

    ''' <summary>The text of how many quotes are registered.</summary>
    Public ReadOnly Property Total_Registros As String
        Get
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Total = Contexto.Set(Of Cotacoes)().Count()
                Return Total & If(Total = 1, " registro", " registros")
            End Using
        End Get
    End Property

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Detalhe_Moeda.Inicializar()
    End Sub

    ''' <summary>
    ''' Reads the quote of the chosen currency on the date. When there is none, the row becomes a
    ''' new quote of that currency and date, and False is returned.
    ''' </summary>
    Public Overloads Function Acha1(Data As Date) As Boolean
        Dim Ordem_Moeda = CInt(If(Detalhe_Moeda.Valor_Salvar, 0))
        Dim Dia = Data.Date
        If Ordem_Moeda <> 0 AndAlso Acha1(Function(C) C.Ordem_Moeda = Ordem_Moeda AndAlso C.Data = Dia, Nothing, True) Then Return True

        Dim Cotacao_Digitada = If(Linha Is Nothing, 0D, Linha.Cotacao)
        ' A new row the search kept already holds the currency and the date the date box shows: it stays current, as
        ' a blank one made current would empty the box bound to its date, and the date set again would search again.
        If Not Linha_Nova Then MyBase.Nova_Linha()
        Linha.Ordem_Moeda = Ordem_Moeda
        Linha.Data = Dia
        Linha.Cotacao = Cotacao_Digitada
        Return False
    End Function

    ''' <summary>
    ''' Chooses the currency of that code and reads into Linha its quote in force on the date (the last one up to
    ''' it); False when it has none.
    ''' </summary>
    Public Function Buscar_Cotacao(Codigo_Moeda As Object, Data As Date) As Boolean
        Detalhe_Moeda.Valor_Chave = Codigo_Moeda
        Dim Ordem_Moeda = CInt(If(Detalhe_Moeda.Valor_Salvar, 0))
        If Ordem_Moeda = 0 Then Return False
        Dim Ate = Data.Date
        Dim Ordem As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordem = Contexto.Set(Of Cotacoes)().Where(Function(C) C.Ordem_Moeda = Ordem_Moeda AndAlso C.Data <= Ate).
                OrderByDescending(Function(C) C.Data).Select(Function(C) C.Ordem).FirstOrDefault()
        End Using
        Return Ordem <> 0 AndAlso Acha1(CLng(Ordem))
    End Function

    ''' <summary>Lists the last quotes of the chosen currency, the newest first.</summary>
    Public Sub Pesquisar_Ultimas()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_Moeda = CInt(If(Detalhe_Moeda.Valor_Salvar, 0))
        Return Contexto_Pesquisa.Set(Of Cotacoes)().Where(Function(C) C.Ordem_Moeda = Ordem_Moeda).
            OrderByDescending(Function(C) C.Data).Take(Quantidade_Ultimas)
    End Function

    ''' <summary>Writes the quote after Validar: currency and date filled, a quote above zero.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha)
        MyBase.Gravar_Linha()
    End Sub

    Public Shared Sub Validar(Cotacao As Cotacoes)
        If Cotacao.Ordem_Moeda = 0 Then Throw New Validacao.Campo_Obrigatorio_Branco("Moeda")
        If Not Cotacao.Data.HasValue Then Throw New Validacao.Campo_Obrigatorio_Branco("Data")
        If Cotacao.Cotacao <= 0 Then Throw New Validacao.Campo_Incorreto("Cotação", "A cotação deve ser maior que zero.")
    End Sub

End Class
