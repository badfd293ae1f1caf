Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of the products in promotion in a branch: the promotions (View_Prod_Serv_Promocional) whose validity
''' meets the period asked, of the products of the class, subclass, group, family and free search values chosen,
''' those in force or ended at the period's end when asked (Situacao), by code or name (Ordem).
''' Pesquisar_Promocao reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Prod_Serv_Promocional_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Sub New()
        MyBase.New(Date.Today, Date.Today)
    End Sub

    Public Const Situacao_Todas As String = "Todas"
    Public Const Situacao_Vigentes As String = "Vigentes"
    Public Const Situacao_Encerradas As String = "Encerradas"
    Public Const Ordem_Codigo As String = "Código"
    Public Const Ordem_Nome As String = "Nome"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler


    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_ProdServ_Classe As New Detalhes_Sub_Tabela(Of Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_ProdServ_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The names of the product's free search fields (product settings).</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Situacao As String() = {Situacao_Todas, Situacao_Vigentes, Situacao_Encerradas}
    Public ReadOnly Property Lista_Ordem As String() = {Ordem_Codigo, Ordem_Nome}
    Public Property Situacao As String = Situacao_Todas
    Public Property Ordem As String = Ordem_Codigo

    ''' <summary>The promotions read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Promocao_Relatorio)

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    Public Sub Validar()
        If Ordem_De(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicio", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>
    ''' The promotions whose validity meets the period (an open end counts as endless), of the situation asked at the
    ''' period's end (in force: not ended by then; ended: ended by then), in the order asked.
    ''' </summary>
    Public Shared Function Escolher(Promocoes As IEnumerable(Of Linha_Promocao_Relatorio), Inicio As Date, Fim As Date, Situacao As String, Ordem As String) As List(Of Linha_Promocao_Relatorio)
        Dim Escolhidas = Promocoes.Where(Function(P) (Not P.Data_Inicial.HasValue OrElse P.Data_Inicial.Value.Date <= Fim) AndAlso
                                                     (Not P.Data_Final.HasValue OrElse P.Data_Final.Value.Date >= Inicio) AndAlso
                                                     (Situacao <> Situacao_Vigentes OrElse Not P.Data_Final.HasValue OrElse P.Data_Final.Value.Date >= Fim) AndAlso
                                                     (Situacao <> Situacao_Encerradas OrElse (P.Data_Final.HasValue AndAlso P.Data_Final.Value.Date < Fim)))
        If Ordem = Ordem_Nome Then Return Escolhidas.OrderBy(Function(P) P.Nome).ThenBy(Function(P) P.Data_Inicial).ToList()
        Return Escolhidas.OrderBy(Function(P) P.Codigo).ThenBy(Function(P) P.Data_Inicial).ToList()
    End Function

    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    Private Function Ler() As List(Of Linha_Promocao_Relatorio)
        Dim Filial = Ordem_De(Detalhe_Filial)
        Dim Classe = Ordem_De(Detalhe_ProdServ_Classe), Subclasse = Ordem_De(Detalhe_ProdServ_SubClasse)
        Dim Grupo = Ordem_De(Detalhe_Grupo), Familia = Ordem_De(Detalhe_Familia)
        Dim P1 = Ordem_De(Detalhe_Pesquisa_1), P2 = Ordem_De(Detalhe_Pesquisa_2), P3 = Ordem_De(Detalhe_Pesquisa_3)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidas = (From V In Contexto.Set(Of View_Prod_Serv_Promocional)().AsNoTracking()
                    Join P In Contexto.Set(Of Prod_Serv)() On V.Ordem_Prod_Serv Equals P.Ordem
                    Where V.Ordem_Filial = Filial AndAlso (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                    Select New Linha_Promocao_Relatorio With {.Codigo = P.Codigo, .Nome = P.Nome, .Filial = V.Nome_Filial, .Tabela = V.Nome_Tabela,
                                                              .Data_Inicial = V.Data_Inicial, .Data_Final = V.Data_Final, .Preco = V.Preco}).ToList()
            Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Lidas.Select(Function(L) L.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
            For Each Linha In Lidas
                Linha.Codigo = Codigo(Linha.Codigo)
            Next
            Return Lidas
        End Using
    End Function

    ''' <summary>Validates the filters and reads the promotions; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Promocao()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Linhas = Escolher(Ler(), Data_Inicial.Value.Date, Data_Final.Value.Date, Situacao, Ordem)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the promotions read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Produtos em Promoção")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Tabela", "Tabela").
            Coluna("Data_Inicial", "Início", "dd/MM/yyyy").Coluna("Data_Final", "Fim", "dd/MM/yyyy").Coluna("Preco", "Preço", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Classe", Detalhe_ProdServ_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_ProdServ_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        If Situacao <> Situacao_Todas Then Layout.Filtro("Situação", Situacao)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
