Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Recovers the prices a price re-marking replaced: reads the XML file the re-marking wrote before changing the
''' prices (Classe_Remarcacao_Preco_Lista_Produtos.Gravar_XML: root Remarcacao_Precos with Data, Ordem_Tabela_Preco and
''' Tabela_Descricao, one Produto per product with Ordem, Codigo, Nome and Preco), checks it against the database
''' (Validar_XML: the errors go to Lista_Erros_Importacao, the products to Lista_Produtos with their current price) and
''' writes the old prices of the products left marked back into the price list (Gravar_Importacao).
''' </summary>
Public Class Classe_Remarcacao_Preco_Importar_XML
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Event Arquivo_Validado(Ocorreu_Erros As Boolean)
    Public Event Terminou_Gravar()

    Private _Caminho_Arquivo As String = ""
    Private _Arquivo_XML As Arquivo_Remarcacao_Preco_XML
    Private _Data_Exportacao_XML As Date?
    Private _Marcar_Todos As Boolean = True
    Private _Controlador_Configuracoes As Classe_Remarcacao_Preco_Configuracoes
    Private _Produtos_Arquivo As New List(Of Produto_Remarcacao_XML)

    Public ReadOnly Property Lista_Produtos As New ObservableCollection(Of Produto_Remarcacao_XML)
    Public ReadOnly Property Lista_Erros_Importacao As New ObservableCollection(Of String)

    Public ReadOnly Property Controlador_Configuracoes As Classe_Remarcacao_Preco_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Remarcacao_Preco_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    Public Property Caminho_Arquivo As String
        Get
            Return _Caminho_Arquivo
        End Get
        Set(value As String)
            SetProperty(_Caminho_Arquivo, value)
        End Set
    End Property

    Public Property Arquivo_XML As Arquivo_Remarcacao_Preco_XML
        Get
            Return _Arquivo_XML
        End Get
        Private Set(value As Arquivo_Remarcacao_Preco_XML)
            SetProperty(_Arquivo_XML, value)
        End Set
    End Property

    ''' <summary>When the file was written: the date the recovered prices are from.</summary>
    Public Property Data_Exportacao_XML As Date?
        Get
            Return _Data_Exportacao_XML
        End Get
        Private Set(value As Date?)
            SetProperty(_Data_Exportacao_XML, value)
        End Set
    End Property

    ''' <summary>Marks or unmarks every product listed.</summary>
    Public Property Marcar_Todos As Boolean
        Get
            Return _Marcar_Todos
        End Get
        Set(value As Boolean)
            SetProperty(_Marcar_Todos, value)
            For Each P In Lista_Produtos
                P.Remarcar = value
            Next
        End Set
    End Property

    ''' <summary>There are products to write back and the file had no errors.</summary>
    Public ReadOnly Property Pode_Gravar As Boolean
        Get
            Return Lista_Produtos.Count > 0 AndAlso Lista_Erros_Importacao.Count = 0
        End Get
    End Property

    ''' <summary>Reads the file of Caminho_Arquivo; a file that is not a re-marking's XML is refused.</summary>
    Public Sub Carregar_Arquivo_XML()
        Lista_Produtos.Clear()
        Lista_Erros_Importacao.Clear()
        _Produtos_Arquivo.Clear()
        Arquivo_XML = Nothing
        Data_Exportacao_XML = Nothing
        If String.IsNullOrWhiteSpace(Caminho_Arquivo) Then Throw New Campo_Obrigatorio_Branco("Caminho do Arquivo")
        If Not File.Exists(Caminho_Arquivo) Then Throw New FileNotFoundException("O arquivo '" & Caminho_Arquivo & "' não foi encontrado.", Caminho_Arquivo)

        Dim Documento As XDocument
        Try
            Documento = XDocument.Load(Caminho_Arquivo)
        Catch ex As Xml.XmlException
            Throw New InvalidDataException("O arquivo não é um XML válido: " & ex.Message, ex)
        End Try
        Dim Raiz = Documento.Root
        If Raiz Is Nothing OrElse Raiz.Name.LocalName <> "Remarcacao_Precos" Then Throw New InvalidDataException("O arquivo não é um XML de remarcação de preços.")

        Dim Data As Date
        Date.TryParse(CStr(Raiz.Attribute("Data")), CultureInfo.InvariantCulture, DateTimeStyles.None, Data)
        Arquivo_XML = New Arquivo_Remarcacao_Preco_XML With {.Data = Data,
                                                             .Ordem_Tabela_Preco = Inteiro(CStr(Raiz.Attribute("Ordem_Tabela_Preco"))),
                                                             .Tabela_Descricao = If(CStr(Raiz.Attribute("Tabela_Descricao")), "")}
        Data_Exportacao_XML = Data

        For Each Elemento In Raiz.Elements("Produto")
            Dim Preco As Decimal
            Decimal.TryParse(CStr(Elemento.Attribute("Preco")), NumberStyles.Number, CultureInfo.InvariantCulture, Preco)
            _Produtos_Arquivo.Add(New Produto_Remarcacao_XML With {.Ordem = Inteiro(CStr(Elemento.Attribute("Ordem"))),
                                                                   .Codigo = If(CStr(Elemento.Attribute("Codigo")), ""),
                                                                   .Produto = If(CStr(Elemento.Attribute("Nome")), ""),
                                                                   .Preco_At_Remarcacao = Preco})
        Next
    End Sub

    ''' <summary>
    ''' Checks the file read against the database: the price list must exist, and each product must exist with the same
    ''' code. Without errors the products are listed with their current price; raises Arquivo_Validado.
    ''' </summary>
    Public Sub Validar_XML()
        Lista_Produtos.Clear()
        Lista_Erros_Importacao.Clear()
        If Arquivo_XML Is Nothing Then Throw New InvalidOperationException("Nenhum arquivo XML foi carregado.")

        If Arquivo_XML.Data = Date.MinValue Then Lista_Erros_Importacao.Add("O arquivo não informa a data em que foi gerado.")
        If _Produtos_Arquivo.Count = 0 Then Lista_Erros_Importacao.Add("O arquivo não contém produtos.")

        Dim Validos As New List(Of Produto_Remarcacao_XML)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Ordem_Tabela = Arquivo_XML.Ordem_Tabela_Preco
            If Not Contexto.Set(Of Tabelas_Preco)().Any(Function(T) T.Ordem = Ordem_Tabela) Then
                Lista_Erros_Importacao.Add("A tabela de preço '" & Arquivo_XML.Tabela_Descricao & "' (" & Ordem_Tabela & ") não existe mais.")
            End If

            Dim Ordens = _Produtos_Arquivo.Select(Function(P) P.Ordem).Distinct().ToList()
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).
                Select(Function(P) New With {P.Ordem, P.Codigo}).ToList().ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Tabela_Preco = Ordem_Tabela AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).
                ToList().GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)

            For Each Item In _Produtos_Arquivo
                Dim Codigo As String = Nothing
                If Not Produtos.TryGetValue(Item.Ordem, Codigo) Then
                    Lista_Erros_Importacao.Add("Produto " & Item.Codigo & " - " & Item.Produto & ": não existe mais no cadastro.")
                    Continue For
                End If
                If Not String.Equals(If(Codigo, "").Trim(), Item.Codigo.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    Lista_Erros_Importacao.Add("Produto " & Item.Codigo & " - " & Item.Produto & ": o código no cadastro agora é " & Codigo & ".")
                    Continue For
                End If
                Dim Preco_Atual As Decimal = 0
                Precos.TryGetValue(Item.Ordem, Preco_Atual)
                Item.Preco = Preco_Atual
                Item.Remarcar = True
                Validos.Add(Item)
            Next
        End Using

        If Lista_Erros_Importacao.Count = 0 Then
            For Each Item In Validos
                Lista_Produtos.Add(Item)
            Next
        End If
        Envia_Propriedade_Alterada("Pode_Gravar")
        RaiseEvent Arquivo_Validado(Lista_Erros_Importacao.Count > 0)
    End Sub

    ''' <summary>Writes the prices of the file back into its price list for the products marked; raises Terminou_Gravar.</summary>
    Public Sub Gravar_Importacao()
        Dim Marcados = Lista_Produtos.Where(Function(P) P.Remarcar).ToList()
        If Marcados.Count > 0 Then
            Dim Ordem_Tabela = Arquivo_XML.Ordem_Tabela_Preco
            Dim Ordens = Marcados.Select(Function(P) P.Ordem).ToList()
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
                Dim Existentes = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Ordem_Tabela AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
                For Each Item In Marcados
                    Dim Linha_Preco = Existentes.FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Item.Ordem)
                    If Linha_Preco Is Nothing Then
                        Linha_Preco = New Prod_Serv_Precos With {.Ordem_Prod_Serv = Item.Ordem, .Ordem_Tabela_Preco = Ordem_Tabela}
                        Contexto.Set(Of Prod_Serv_Precos)().Add(Linha_Preco)
                    End If
                    Linha_Preco.Preco = Item.Preco_At_Remarcacao
                Next
                Contexto.SaveChanges()
            End Using
            For Each Item In Marcados
                Item.Preco = Item.Preco_At_Remarcacao
            Next
        End If
        RaiseEvent Terminou_Gravar()
    End Sub

    ''' <summary>Forgets the file and its products.</summary>
    Public Sub Limpar_Dados()
        Caminho_Arquivo = ""
        Arquivo_XML = Nothing
        Data_Exportacao_XML = Nothing
        _Produtos_Arquivo.Clear()
        Lista_Produtos.Clear()
        Lista_Erros_Importacao.Clear()
        Marcar_Todos = True
        Envia_Propriedade_Alterada("Pode_Gravar")
    End Sub

    Private Shared Function Inteiro(Texto As String) As Integer
        Dim Valor As Integer
        Integer.TryParse(Texto, NumberStyles.Integer, CultureInfo.InvariantCulture, Valor)
        Return Valor
    End Function

End Class
