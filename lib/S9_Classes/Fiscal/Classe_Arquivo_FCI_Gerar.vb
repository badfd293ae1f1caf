Imports System.Globalization
Imports System.IO
Imports System.Text
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The FCI file (screen UC_Arquivo_FCI_Gerar): the products marked Gerar_FCI_Externo (Controlador_Gerar_FCI), each
''' valued at its price in the price table chosen, with the imported share of its latest FCI; products are added and
''' removed there and saved by Gravar_Produtos. Gerar_Arquivo_FCI writes the import content file of the public layout
''' (records 0000 to 9999, fields split by "|") of the current branch into the folder Destino_Arquivo.
''' </summary>
Public Class Classe_Arquivo_FCI_Gerar
    Inherits BindableBase

    Private ReadOnly _Removidos As New List(Of Integer)
    Private Shared ReadOnly Cultura As New CultureInfo("pt-BR")

    Public ReadOnly Property Controlador_Produtos As New Classe_ProdServ
    Public ReadOnly Property Controlador_Gerar_FCI As New Classe_Prod_Serv_Gerar_FCI_Externo

    Private _Tabelas_Preco As List(Of Tabelas_Preco)
    Public ReadOnly Property Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _Tabelas_Preco
        End Get
    End Property

    Private _Ordem_Tabela_Preco As Integer
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Destino_Arquivo As String = ""
    Public Property Destino_Arquivo As String
        Get
            Return _Destino_Arquivo
        End Get
        Set(value As String)
            SetProperty(_Destino_Arquivo, value)
        End Set
    End Property

    Public Sub Pesquisar_Produtos()
        _Removidos.Clear()
        Controlador_Gerar_FCI.Lista_Filtrada.Clear()
        For Each Linha In Controlador_Gerar_FCI.Linhas_Produtos()
            Controlador_Gerar_FCI.Lista_Filtrada.Add(Linha)
        Next
        Atualiza_Preco_Venda()
    End Sub

    ''' <summary>Each product's sale price in the price table chosen and the imported share of it.</summary>
    Public Sub Atualiza_Preco_Venda()
        Dim Ordens = Controlador_Gerar_FCI.Lista_Filtrada.Select(Function(L) L.Ordem).ToList()
        Dim Tabela = Ordem_Tabela_Preco
        Dim Precos As New Dictionary(Of Integer, Decimal)
        If Ordens.Count > 0 Then
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                For Each Preco In Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Tabela AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
                    Precos(Preco.Ordem_Prod_Serv) = Preco.Preco
                Next
            End Using
        End If
        For Each Linha In Controlador_Gerar_FCI.Lista_Filtrada
            Linha.Preco_Venda = If(Precos.ContainsKey(Linha.Ordem), Precos(Linha.Ordem), 0D)
            Linha.FCI_Valor = Math.Round(Linha.Preco_Venda * Linha.FCI_Perc_Importado / 100D, 2)
        Next
    End Sub

    ''' <summary>Puts the product found (Controlador_Produtos.Linha) in the list: only goods whose origin carries an FCI.</summary>
    Public Sub Adicionar_Produto()
        Dim Produto = Controlador_Produtos.Linha
        If Produto Is Nothing OrElse Produto.Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "Informe o produto.")
        If Not [Enum].IsDefined(GetType(Enumerador.Origem_Mercadoria), Produto.Origem) Then
            Throw New Campo_Incorreto("Origem", "A origem do produto não exige FCI (somente as origens 3, 5 e 8).")
        End If
        If Controlador_Gerar_FCI.Lista_Filtrada.Any(Function(L) L.Ordem = Produto.Ordem) Then
            Throw New Valor_Ja_Esta_na_Lista("Produto", "O produto já está na lista.")
        End If
        Dim Linha = Controlador_Gerar_FCI.Linhas_Produtos(New List(Of Integer) From {Produto.Ordem}).First()
        _Removidos.Remove(Linha.Ordem)
        Controlador_Gerar_FCI.Lista_Filtrada.Add(Linha)
        Atualiza_Preco_Venda()
    End Sub

    Public Sub Remover_Produtos(Produtos As IEnumerable(Of View_Prod_Serv_Gerar_FCI_Externo))
        For Each Linha In Produtos.ToList()
            Controlador_Gerar_FCI.Lista_Filtrada.Remove(Linha)
            If Not _Removidos.Contains(Linha.Ordem) Then _Removidos.Add(Linha.Ordem)
        Next
    End Sub

    ''' <summary>Marks the products of the list Gerar_FCI_Externo, and unmarks those removed from it.</summary>
    Public Sub Gravar_Produtos()
        Dim Incluidos = Controlador_Gerar_FCI.Lista_Filtrada.Select(Function(L) L.Ordem).ToList()
        Dim Alterados = Incluidos.Concat(_Removidos).ToList()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Produto In Contexto.Set(Of Prod_Serv)().Where(Function(P) Alterados.Contains(P.Ordem)).ToList()
                Produto.Gerar_FCI_Externo = Incluidos.Contains(Produto.Ordem)
            Next
            Contexto.SaveChanges()
        End Using
        _Removidos.Clear()
    End Sub

    ''' <summary>Writes the file of the products in the list into Destino_Arquivo and returns its path.</summary>
    Public Function Gerar_Arquivo_FCI() As String
        If String.IsNullOrWhiteSpace(Destino_Arquivo) Then Throw New Campo_Obrigatorio_Branco("Destino_Arquivo", "Informe a pasta de destino do arquivo.")
        Dim Filial = CType(Ambiente.Filial_Atual.Instancia, Filiais)
        Dim CNPJ = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Filial.CNPJ)
        Dim Blocos As New List(Of List(Of String))
        Blocos.Add(New List(Of String) From {
            Registro("0000", CNPJ, Filial.Nome, "1.0"),
            Registro("0010", CNPJ, Filial.Nome, JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Filial.IE), Filial.Endereco & If(String.IsNullOrEmpty(Filial.Numero), "", ", " & Filial.Numero),
                     JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Filial.CEP), Filial.Cidade, Filial.UF)})
        Blocos(0).Add(Registro("0990", CStr(Blocos(0).Count + 1)))
        Blocos.Add(New List(Of String) From {"5001"})
        For Each Linha In Controlador_Gerar_FCI.Lista_Filtrada
            Dim Conteudo = If(Linha.Preco_Venda = 0, 0D, Math.Round(Linha.FCI_Valor / Linha.Preco_Venda * 100D, 2))
            Blocos(1).Add(Registro("5020", Linha.Nome, JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Linha.Codigo_NCM), Linha.Codigo, "", Linha.Unidade,
                                   Linha.Preco_Venda.ToString("0.00", Cultura), Linha.FCI_Valor.ToString("0.00", Cultura), Conteudo.ToString("0.00", Cultura)))
        Next
        Blocos(1).Add(Registro("5990", CStr(Blocos(1).Count + 1)))
        Dim Linhas = Blocos.SelectMany(Function(B) B).ToList()
        Dim Tipos = Linhas.Select(Function(L) L.Substring(0, 4)).Concat({"9001", "9900", "9990", "9999"}).Distinct().ToList()
        Dim Bloco_9 As New List(Of String) From {"9001"}
        For Each Tipo In Tipos
            Bloco_9.Add(Registro("9900", Tipo, CStr(If(Tipo = "9900", Tipos.Count, Math.Max(1, Linhas.Where(Function(L) L.StartsWith(Tipo)).Count)))))
        Next
        Bloco_9.Add(Registro("9990", CStr(Bloco_9.Count + 2)))
        Bloco_9.Add(Registro("9999", CStr(Linhas.Count + Bloco_9.Count + 1)))
        Linhas.AddRange(Bloco_9)
        Dim Arquivo = Path.Combine(Destino_Arquivo, "FCI_" & CNPJ & "_" & Date.Now.ToString("yyyyMMddHHmmss") & ".txt")
        File.WriteAllLines(Arquivo, Linhas, Encoding.GetEncoding("ISO-8859-1"))
        Return Arquivo
    End Function

    Private Shared Function Registro(ParamArray Campos As String()) As String
        Return String.Join("|", Campos.Select(Function(C) If(C, "").Replace("|", " ").Trim()))
    End Function

End Class
