Imports System.IO
Imports System.Text
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The advanced product search (consulta 1: products, consulta 2: services): the items that hold the text typed, in the
''' filters of Controlador_Filtro_Busca_Avancada (kept per search and screen) and, when Ordem_Pai_Similar is set, among the
''' similar products of that item. Lista holds Linha_Pesquisa_Avancada_Prod_Serv rows.
''' </summary>
Public Class Classe_ProdServ_Pesquisa_Avancada
    Inherits S9Classe_Dados(Of Prod_Serv)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto As String = ""
    Private _Tipo As Tipo_Busca_Avancada_Prod_Serv = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1
    Private _Tela As String = ""
    Private _Lista_Exportar As List(Of Prod_Serv)
    Private _Controlador_Configuracoes_Busca_Avancada As Classe_ProdServ_Configuracoes_Busca_Avancada
    Private _Controlador_Filtro_Busca_Avancada As Classe_ProdServ_Filtros_Avancados

    ''' <summary>The lines of the time each step of a search took, when they are asked for.</summary>
    Public Event Tempos(Tempos As List(Of String))
    Public Event Concluiu_Exportacao()
    Public Event Ocorreu_Erro_Exportacao(Erro As Exception)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the filters and settings of the search Tipo opened by the screen Tela.</summary>
    Public Sub Inicializar(Tipo As Tipo_Busca_Avancada_Prod_Serv, Tela As String, Habilita_Opcoes_Filtros As Boolean)
        _Tipo = Tipo
        _Tela = If(Tela, "")
        _Controlador_Filtro_Busca_Avancada = New Classe_ProdServ_Filtros_Avancados(Tipo, _Tela, Not Habilita_Opcoes_Filtros)
        _Controlador_Configuracoes_Busca_Avancada = Nothing
    End Sub

    ''' <summary>The filters of the search (a screen may put filters of its own in their place, e.g. kept under its name).</summary>
    Public Property Controlador_Filtro_Busca_Avancada As Classe_ProdServ_Filtros_Avancados
        Get
            Return _Controlador_Filtro_Busca_Avancada
        End Get
        Set(value As Classe_ProdServ_Filtros_Avancados)
            _Controlador_Filtro_Busca_Avancada = value
            Envia_Propriedade_Alterada("Controlador_Filtro_Busca_Avancada")
            Envia_Propriedade_Alterada("Controlador_Filtro")
        End Set
    End Property

    ''' <summary>The filters of the kinds of item and classification (the same object as Controlador_Filtro_Busca_Avancada; a screen may give its own).</summary>
    Public Property Controlador_Filtro As Classe_ProdServ_Filtros
        Get
            Return Controlador_Filtro_Busca_Avancada
        End Get
        Set(value As Classe_ProdServ_Filtros)
            Controlador_Filtro_Busca_Avancada = DirectCast(value, Classe_ProdServ_Filtros_Avancados)
        End Set
    End Property

    Public ReadOnly Property Controlador_Configuracoes_Busca_Avancada As Classe_ProdServ_Configuracoes_Busca_Avancada
        Get
            If _Controlador_Configuracoes_Busca_Avancada Is Nothing Then _Controlador_Configuracoes_Busca_Avancada = New Classe_ProdServ_Configuracoes_Busca_Avancada(_Tipo, _Tela)
            Return _Controlador_Configuracoes_Busca_Avancada
        End Get
    End Property

    ''' <summary>The fiscal sale's settings of the search (tax class for an operation and a state).</summary>
    Public ReadOnly Property Configuracao_Busca As New Configuracao_Busca_Prod_Serv

    ''' <summary>The result layout in use.</summary>
    Public Property Template_Atual As String = ""

    ''' <summary>Whether the rows show the cost (the cost shortcut toggles it).</summary>
    Public Property Exibir_Custo As Boolean
        Get
            Return _Exibir_Custo
        End Get
        Set(value As Boolean)
            SetProperty(_Exibir_Custo, value)
        End Set
    End Property
    Private _Exibir_Custo As Boolean

    ''' <summary>Whether the prices are shown in the currency of the item (the currency shortcut toggles it).</summary>
    Public Property Converter_Precos As Boolean
        Get
            Return _Converter_Precos
        End Get
        Set(value As Boolean)
            SetProperty(_Converter_Precos, value)
        End Set
    End Property
    Private _Converter_Precos As Boolean

    ''' <summary>When set, only the similar products of this item are listed.</summary>
    Public Property Ordem_Pai_Similar As Integer

    ''' <summary>The page the search showed before (a later search goes back to it).</summary>
    Public Property Pagina_Busca_Anterior As Integer

    ''' <summary>Whether the last search found the item by its exact code (no paging then).</summary>
    Public ReadOnly Property Busca_Codigo As Boolean

    ''' <summary>Takes the layout chosen: the rows a page shows follow the filters' choice.</summary>
    Public Sub Configurar_Busca(Nome_Template As String, Colunas As Object)
        Template_Atual = If(Nome_Template, "")
        If Controlador_Filtro_Busca_Avancada IsNot Nothing Then Qtde_Por_Pagina = CInt(Controlador_Filtro_Busca_Avancada.Quantidade_Exibicao)
    End Sub

    ''' <summary>Searches the items: by exact code first; otherwise those whose name, nickname or code hold the text.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto = If(Texto, "").Trim()
        Dim Codigo = _Texto
        _Busca_Codigo = Codigo <> "" AndAlso Filtrar(Contexto_Lista).Any(Function(P) P.Codigo = Codigo)
        If Controlador_Filtro_Busca_Avancada IsNot Nothing Then Qtde_Por_Pagina = CInt(Controlador_Filtro_Busca_Avancada.Quantidade_Exibicao)
        MyBase.Pesquisar()
    End Sub

    ''' <summary>Searches the item of that exact code only (e.g. a listed item's own search for its stock).</summary>
    Public Sub Pesquisar_Codigo(Codigo As String)
        _Texto = If(Codigo, "").Trim()
        _Busca_Codigo = _Texto <> ""
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Filtrar(Contexto_Pesquisa)
        If _Busca_Codigo Then
            Dim Codigo = _Texto
            Consulta = Consulta.Where(Function(P) P.Codigo = Codigo)
        ElseIf _Texto <> "" Then
            Consulta = Classe_ProdServ.Filtrar(Consulta, _Texto, Filtro_Ou_Padrao())
        Else
            Consulta = Consulta.OrderBy(Function(P) P.Nome).ThenBy(Function(P) P.Ordem)
        End If
        Return Consulta.Select(Function(P) New Linha_Pesquisa_Avancada_Prod_Serv With {.Linha_Banco_Dados = P})
    End Function

    Private Function Filtro_Ou_Padrao() As Classe_ProdServ_Filtros
        If Controlador_Filtro_Busca_Avancada Is Nothing Then Inicializar(_Tipo, _Tela, True)
        Return Controlador_Filtro_Busca_Avancada
    End Function

    ''' <summary>The items within the filters (kind, classification, products or services, manufacturer, stock, similar).</summary>
    Private Function Filtrar(Contexto_Pesquisa As S9DbContext) As IQueryable(Of Prod_Serv)
        Dim Filtro = DirectCast(Filtro_Ou_Padrao(), Classe_ProdServ_Filtros_Avancados)
        Dim Consulta = Classe_ProdServ.Filtrar(Contexto_Pesquisa.Set(Of Prod_Serv)(), "", Filtro).AsQueryable()
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        If Filtro.Tipo_Prod_Serv = Servico Then
            Consulta = Consulta.Where(Function(P) P.Tipo = Servico)
        ElseIf Filtro.Tipo_Prod_Serv <> "" Then
            Consulta = Consulta.Where(Function(P) P.Tipo <> Servico)
        End If
        Dim Fabricante = If(IsNumeric(Filtro.Detalhe_Fabricante.Valor_Salvar), CInt(Filtro.Detalhe_Fabricante.Valor_Salvar), 0)
        If Fabricante <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Fabricante = Fabricante)
        Dim Observacao = If(Filtro.Observacao, "").Trim()
        If Observacao <> "" Then Consulta = Consulta.Where(Function(P) P.Observacao.Contains(Observacao))
        If Ordem_Pai_Similar <> 0 Then
            Dim Pai = Ordem_Pai_Similar
            Dim Similares = Contexto_Pesquisa.Set(Of Prod_Serv_Similares)().Where(Function(S) S.Ordem_Prod_Serv = Pai).Select(Function(S) S.Ordem_Prod_Serv_Similar)
            Consulta = Consulta.Where(Function(P) Similares.Contains(P.Ordem))
        End If
        If Not Filtro.Mostrar_Sem_Estoque Then
            Consulta = Classe_ProdServ_Estoque.Com_Estoque(Consulta, Contexto_Pesquisa.Set(Of View_Movimento_Prod_Serv)(), Contexto_Pesquisa.Set(Of Movimento)(),
                                                           Controlador_Configuracoes_Busca_Avancada.Ordem_Filial_Estoque)
        End If
        Return Consulta
    End Function

    ''' <summary>Reads the main picture of the item of a row.</summary>
    Public Sub Pesquisar_Foto(Linha_Pesquisa As Object)
        Dim Item = TryCast(Linha_Pesquisa, Linha_Pesquisa_Avancada_Prod_Serv)
        If Item Is Nothing OrElse Item.Linha_Banco_Dados Is Nothing Then Exit Sub
        Dim Ordem = Item.Linha_Banco_Dados.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Item.Foto = Contexto.Set(Of Prod_Serv_Fotos)().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Posicao).Select(Function(F) F.Foto).FirstOrDefault()
        End Using
    End Sub

    ''' <summary>Reads every item of the search (all pages) to be exported; raises Concluiu_Exportacao or Ocorreu_Erro_Exportacao.</summary>
    Public Function Pesquisa_Exportar_Lista() As Task
        Return Task.Run(Sub()
                            Try
                                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                    _Lista_Exportar = DirectCast(Monta_Query_Pro(Contexto), IQueryable(Of Linha_Pesquisa_Avancada_Prod_Serv)).
                                        Select(Function(L) L.Linha_Banco_Dados).ToList()
                                End Using
                            Catch ex As Exception
                                RaiseEvent Ocorreu_Erro_Exportacao(ex)
                                Exit Sub
                            End Try
                            RaiseEvent Concluiu_Exportacao()
                        End Sub)
    End Function

    ''' <summary>Writes the items read by Pesquisa_Exportar_Lista (code, name, unit) to a CSV file the user chooses.</summary>
    Public Sub Exportar_Lista()
        If _Lista_Exportar Is Nothing Then Exit Sub
        Dim Dialogo As New Microsoft.Win32.SaveFileDialog With {.Filter = "CSV (*.csv)|*.csv", .FileName = "Produtos.csv"}
        If Dialogo.ShowDialog() <> True Then Exit Sub
        File.WriteAllText(Dialogo.FileName, Texto_Exportacao(_Lista_Exportar), Encoding.UTF8)
    End Sub

    ''' <summary>The CSV text of the items: a header line, then code;name;nickname of each.</summary>
    Public Shared Function Texto_Exportacao(Itens As IEnumerable(Of Prod_Serv)) As String
        Dim Texto As New StringBuilder("Código;Nome;Apelido" & vbCrLf)
        For Each Item In Itens
            Texto.Append(Campo_Csv(Item.Codigo)).Append(";"c).Append(Campo_Csv(Item.Nome)).Append(";"c).Append(Campo_Csv(Item.Apelido)).Append(vbCrLf)
        Next
        Return Texto.ToString()
    End Function

    Private Shared Function Campo_Csv(Valor As String) As String
        Valor = If(Valor, "")
        If Valor.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return Valor
        Return """" & Valor.Replace("""", """""") & """"
    End Function

End Class
