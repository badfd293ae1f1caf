Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The import of a supplier's NF-e XML into the purchase being entered (Controlador_Movimento).
''' Carregar_Arquivo_XML reads the file of Caminho_Arquivo (NFe_Serializada), lists its products
''' (Lista_Produtos_XML) and, row by row, the products of the register found for them by code
''' (Lista_Produtos_Enviados_Encontrados), and takes the supplier by its CNPJ; the user pairs the
''' rows left; Realiza_Importacao then writes the note's data and the paired items into the purchase.
''' </summary>
Public Class Classe_Importacao_XML
    Implements INotifyPropertyChanged

    ''' <summary>A read NF-e: its XML (nfeProc) and its items as the items of a movement.</summary>
    Public Class Nota_Serializada
        Public Property nfeProc As nfeProc
        Public Property Controlador_Movimento As Classe_Movimento_Entrada_Tela_Entrada
    End Class

    Private ReadOnly _Controlador_Movimento As Classe_Movimento
    Private _Caminho_Arquivo As String = ""
    Private _NFe_Serializada As Nota_Serializada
    Private _Controlador_Configuracoes As Classe_Configuracoes_Importacao_XML
    Private _Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    Private Sub Avisar(Nome As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome))
    End Sub

    ''' <summary>The purchase the note is imported into.</summary>
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>The XML file to read.</summary>
    Public Property Caminho_Arquivo As String
        Get
            Return _Caminho_Arquivo
        End Get
        Set(value As String)
            _Caminho_Arquivo = value
            Avisar("Caminho_Arquivo")
        End Set
    End Property

    ''' <summary>The note read (Nothing before Carregar_Arquivo_XML).</summary>
    Public ReadOnly Property NFe_Serializada As Nota_Serializada
        Get
            Return _NFe_Serializada
        End Get
    End Property

    Public ReadOnly Property Lista_Produtos_XML As New ObservableCollection(Of Classe_View_Movimento_Prod_Serv_Importacao_Xml)
    Public ReadOnly Property Lista_Produtos_Enviados_Encontrados As New ObservableCollection(Of Classe_View_Movimento_Prod_Serv_Importacao_Xml)

    Public ReadOnly Property Controlador_Configuracoes As Classe_Configuracoes_Importacao_XML
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Configuracoes_Importacao_XML
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>The sellers of a returned sale (an entry of a DEV operation) the import takes.</summary>
    Public ReadOnly Property Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Vendedor1 Is Nothing Then _Detalhe_Vendedor1 = New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
            Return _Detalhe_Vendedor1
        End Get
    End Property

    Public ReadOnly Property Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Vendedor2 Is Nothing Then _Detalhe_Vendedor2 = New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
            Return _Detalhe_Vendedor2
        End Get
    End Property

    ''' <summary>Forgets the note read and its rows (and the file's path with Limpar_Caminho); a file may be opened again.</summary>
    Public Sub Limpar(Limpar_Caminho As Boolean)
        _NFe_Serializada = Nothing
        Lista_Produtos_XML.Clear()
        Lista_Produtos_Enviados_Encontrados.Clear()
        If Limpar_Caminho Then Caminho_Arquivo = ""
        Controlador_Movimento.Importacao_XML_Ativo = True
        Avisar("NFe_Serializada")
    End Sub

    ''' <summary>
    ''' Reads the NF-e of Caminho_Arquivo: its rows of products (services are not imported), the
    ''' products of the register whose code or barcode is the XML's, and the supplier of the
    ''' issuer's CNPJ or CPF.
    ''' </summary>
    Public Sub Carregar_Arquivo_XML()
        If String.IsNullOrWhiteSpace(Caminho_Arquivo) Then Throw New Campo_Obrigatorio_Branco("Caminho_Arquivo", "Informe o arquivo XML da nota.")
        If Not File.Exists(Caminho_Arquivo) Then Throw New Campo_Incorreto("Caminho_Arquivo", "O arquivo '" & Caminho_Arquivo & "' não foi encontrado.")
        Dim Nota As nfeProc
        Using Leitor As New StreamReader(Caminho_Arquivo)
            Nota = nfeProc.Ler(Leitor)
        End Using
        Limpar(False)

        Dim Movimento_XML As New Classe_Movimento_Entrada_Tela_Entrada(True)
        Movimento_XML.Nova_Linha()
        For Each Item In Itens_Movimento(Nota, Movimento_XML.Controlador_Itens)
            Movimento_XML.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Next
        _NFe_Serializada = New Nota_Serializada With {.nfeProc = Nota, .Controlador_Movimento = Movimento_XML}

        For Each Det In Nota.NFe.infNFe.det.Where(Function(D) D.imposto Is Nothing OrElse D.imposto.ISSQN Is Nothing)
            Dim Linha_XML = Linha_Produto_XML(Det)
            Linha_XML.Selecionado.Linha_Banco_Dados.Codigo = Det.prod.cProd
            Linha_XML.Selecionado.Linha_Banco_Dados.Nome = Det.prod.xProd
            Lista_Produtos_XML.Add(Linha_XML)

            Dim Linha_Encontrada = Linha_Produto_XML(Det)
            Dim Encontrado = Encontrar(Det.prod.cProd)
            If Encontrado Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Det.prod.cEAN) AndAlso Det.prod.cEAN <> "SEM GTIN" Then Encontrado = Encontrar(Det.prod.cEAN)
            If Encontrado IsNot Nothing Then Linha_Encontrada.Adiciona_Ou_Seleciona_Novo_Item(Item_Do_Produto(Encontrado))
            Lista_Produtos_Enviados_Encontrados.Add(Linha_Encontrada)
        Next

        Dim Emitente = Nota.NFe.infNFe.emit
        Dim Documento = If(String.IsNullOrEmpty(Emitente.CNPJ), Emitente.CPF, Emitente.CNPJ)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Ordem_Fornecedor = Contexto.Set(Of Cli_For)().Where(Function(C) C.CNPJ = Documento).Select(Function(C) C.Ordem).FirstOrDefault()
            If Ordem_Fornecedor <> 0 Then Controlador_Movimento.Inicia_Cli_For(Ordem_Fornecedor)
        End Using
        Controlador_Movimento.Importacao_XML_Ativo = False
        Avisar("NFe_Serializada")
    End Sub

    ''' <summary>A row for the XML's item, with its code, name, unit and quantity.</summary>
    Public Shared Function Linha_Produto_XML(Det As nfeProc.Tdet) As Classe_View_Movimento_Prod_Serv_Importacao_Xml
        Return New Classe_View_Movimento_Prod_Serv_Importacao_Xml With {
            .Item_XML = Det, .Codigo = Det.prod.cProd, .Codigo_Original = Det.prod.cProd, .Nome = Det.prod.xProd,
            .Nome_Unidade_Venda = Det.prod.uCom, .Quantidade_XML = Det.prod.qCom}
    End Function

    ''' <summary>The note's items as items of a movement: services (items with ISSQN) apart from products.</summary>
    Public Shared Function Itens_Movimento(Nota As nfeProc, Controlador_Itens As Classe_Movimento_Item) As List(Of Movimento_Item)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        Dim Produto = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Produto))
        Dim Itens As New List(Of Movimento_Item)
        For Each Det In Nota.NFe.infNFe.det
            Dim Item As New Movimento_Item_Importacao_XML(Controlador_Itens)
            With Item.Linha_Banco_Dados
                .Codigo = Det.prod.cProd
                .Nome = Det.prod.xProd
                .Tipo = If(Det.imposto IsNot Nothing AndAlso Det.imposto.ISSQN IsNot Nothing, Servico, Produto)
                .CFOP_NF = Det.prod.CFOP
            End With
            Item.Quantidade = Det.prod.qCom
            Item.Preco_Unitario = Det.prod.vUnCom
            Itens.Add(Item)
        Next
        Return Itens
    End Function

    Private Function Encontrar(Codigo As String) As Funcoes_Util_Dados.Retorno_Encontra_Produto
        Try
            Dim Retorno = Funcoes_Util_Dados.Encontra_Produto(Codigo, 0, True, True)
            Return If(Retorno.Existe, Retorno, Nothing)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function Item_Do_Produto(Produto As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Movimento_Item_Importacao_XML
        Dim Item As New Movimento_Item_Importacao_XML(Controlador_Movimento.Controlador_Itens)
        With Item.Linha_Banco_Dados
            .Ordem_Prod_Serv = Produto.Ordem
            .Codigo = Produto.Codigo
            .Nome = Produto.Nome
            .Tipo = Produto.Tipo
            .Ordem_Cor = Produto.Ordem_Cor
            .Codigo_Cor = Produto.Cor
            .Nome_Cor = Produto.Nome_Cor
            .Ordem_Tamanho = Produto.Ordem_Tamanho
            .Codigo_Tamanho = Produto.Tamanho
            .Nome_Tamanho = Produto.Nome_Tamanho
            .Ordem_Edicao = Produto.Ordem_Edicao
            .Codigo_Edicao = Produto.Edicao
            .Nome_Edicao = Produto.Nome_Edicao
            .Qtde_Fracionada_Casas_Decimais = CInt(Produto.Qtde_Fracionada_Casas_Decimais)
        End With
        Return Item
    End Function

    ''' <summary>The product of the register of a typed code (Nothing when none); a grade or edition code without its item raises its exception.</summary>
    Public Function Pesquisa_Produto(Texto As String) As Funcoes_Util_Dados.Retorno_Encontra_Produto
        Dim Retorno = Funcoes_Util_Dados.Encontra_Produto(Texto)
        Return If(Retorno.Existe, Retorno, Nothing)
    End Function

    ''' <summary>The row's item takes the XML's quantity times the units in each XML unit.</summary>
    Public Sub Atualiza_Quantidade_Multiplicado_Caixas_Com(Linha As Classe_View_Movimento_Prod_Serv_Importacao_Xml)
        If Linha Is Nothing OrElse Linha.Selecionado Is Nothing Then Exit Sub
        Linha.Selecionado.Quantidade = Linha.Quantidade_XML * If(Linha.Caixa_Com <= 0, 1D, Linha.Caixa_Com)
    End Sub

    ''' <summary>Whether the quantity has more decimal places than the product of the key takes.</summary>
    Public Function Verifica_Quantidade_Casas(Ordem_Prod_Serv As Integer?, Quantidade As Decimal) As Boolean
        If If(Ordem_Prod_Serv, 0) = 0 Then Return False
        Dim Ordem = Ordem_Prod_Serv.Value
        Dim Casas As Decimal
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Casas = Contexto.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = Ordem).Select(Function(P) P.Qtde_Fracionada_Casas_Decimais).FirstOrDefault()
        End Using
        Return Casas_Decimais(Quantidade) > Casas
    End Function

    ''' <summary>The decimal places a quantity uses (1.250 uses 2).</summary>
    Public Shared Function Casas_Decimais(Valor As Decimal) As Integer
        Dim Texto = Valor.ToString(Globalization.CultureInfo.InvariantCulture)
        If Not Texto.Contains(".") Then Return 0
        Return Texto.Split("."c)(1).TrimEnd("0"c).Length
    End Function

    ''' <summary>Refuses the import while a row of the XML has no product of the register paired with it.</summary>
    Public Sub Validar_Produtos_Shop()
        If Lista_Produtos_Enviados_Encontrados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Caminho_Arquivo", "Abra o XML de uma nota com produtos para importar.")
        For Each Linha In Lista_Produtos_Enviados_Encontrados
            Dim Item = Linha.Selecionado
            If (Item Is Nothing OrElse If(Item.Linha_Banco_Dados.Ordem_Prod_Serv, 0) = 0) AndAlso Linha.Grades.Count = 0 Then
                Throw New Campo_Obrigatorio_Branco("Produto", "O produto '" & Linha.Codigo_Original & " - " & Linha.Nome & "' do XML não foi relacionado a um produto cadastrado.")
            End If
        Next
    End Sub

    ''' <summary>The paired products (one a line) that have no entry tax class; "" when all have.</summary>
    Public Function Verifica_Classe_Imposto_Produtos() As String
        Dim Ordens = Ordens_Pareadas()
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Sem_Classe = Contexto.Set(Of Prod_Serv)().Where(Function(P) Ordens.Contains(P.Ordem) AndAlso P.Ordem_Classe_Imposto_Entrada = 0).
                                 Select(Function(P) P.Codigo & " - " & P.Nome).ToList()
            Return String.Join(vbCrLf, Sem_Classe)
        End Using
    End Function

    ''' <summary>The XML's products (one a line) whose CFOP, turned into the entry's, is not registered; "" when all are.</summary>
    Public Function Verifica_CFOP_Produtos() As String
        Dim Cadastrados As List(Of String)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Cadastrados = Contexto.Set(Of CFOP)().Select(Function(C) C.Codigo).ToList()
        End Using
        Return String.Join(vbCrLf, Lista_Produtos_XML.Where(Function(L) L.Item_XML IsNot Nothing AndAlso
                                                                 Not Cadastrados.Contains(CFOP_Entrada(L.Item_XML.prod.CFOP))).
                                                       Select(Function(L) L.Codigo & " - " & L.Nome & " (CFOP " & CFOP_Entrada(L.Item_XML.prod.CFOP) & ")"))
    End Function

    ''' <summary>The entry's CFOP of the issuer's: 5xxx becomes 1xxx, 6xxx 2xxx and 7xxx 3xxx.</summary>
    Public Shared Function CFOP_Entrada(CFOP_Saida As String) As String
        Dim Codigo = If(CFOP_Saida, "").Replace(".", "").Trim()
        If Codigo.Length <> 4 Then Return Codigo
        Select Case Codigo(0)
            Case "5"c : Return "1" & Codigo.Substring(1)
            Case "6"c : Return "2" & Codigo.Substring(1)
            Case "7"c : Return "3" & Codigo.Substring(1)
            Case Else : Return Codigo
        End Select
    End Function

    Private Function Ordens_Pareadas() As List(Of Integer)
        Return Lista_Produtos_Enviados_Encontrados.Where(Function(L) L.Selecionado IsNot Nothing).
                   Select(Function(L) If(L.Selecionado.Linha_Banco_Dados.Ordem_Prod_Serv, 0)).Where(Function(O) O <> 0).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Writes the note into the purchase: its document (model 55, series, number, key, issue date),
    ''' the sellers of a return, and each paired product as an item with the XML's quantity (times
    ''' the units in each XML unit, or split over the grades chosen), unit price, discount, CFOP of
    ''' entry and taxes (ICMS only when the settings take it from the XML).
    ''' </summary>
    Public Sub Realiza_Importacao()
        If _NFe_Serializada Is Nothing Then Throw New Campo_Obrigatorio_Branco("Caminho_Arquivo", "Abra o XML da nota antes de importar.")
        Validar_Produtos_Shop()
        Dim Nota = _NFe_Serializada.nfeProc.NFe.infNFe
        Dim Movimento = Controlador_Movimento.Linha

        ' The supplier's note of the entry (its third party note, which the entry screen shows and writes).
        Dim Entrada = TryCast(Controlador_Movimento, Classe_Movimento_Entrada_Tela_Entrada)
        With If(Entrada Is Nothing, Controlador_Movimento.Controlador_Documentos_Fiscais.Linha, Entrada.Nota_Terceiro)
            .Modelo = If(Nota.ide.mod, "55")
            .Serie = Nota.ide.serie
            .Numero = Nota.ide.nNF
            .Data_Emissao = Nota.ide.Data_Emissao
            .Chave_Acesso = Nota.Chave
            .Tipo_Documento = Classe_Movimento_Entrada_Tela_Entrada.Tipo_Documento_Terceiro
        End With
        If Detalhe_Vendedor1.Valor_Salvar IsNot Nothing Then Movimento.Ordem_Vendedor1 = CInt(Detalhe_Vendedor1.Valor_Salvar)
        If Detalhe_Vendedor2.Valor_Salvar IsNot Nothing Then Movimento.Ordem_Vendedor2 = CInt(Detalhe_Vendedor2.Valor_Salvar)
        If Nota.emit IsNot Nothing Then Movimento.CRT = Nota.emit.CRT

        Dim Importar_ICMS = CInt(Controlador_Configuracoes.CONSIDERAR_ICMS) <> CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Importar_XML_ICMS.Nao_Importar_Impostos_ICMS_do_XML))
        ' The registered CFOPs by code: each item takes that of its CFOP of entry (its key, code and name), as the tax check's
        ' magnifier gives it; one not registered (listed by Verifica_CFOP_Produtos) is left to be picked there.
        Dim CFOPs As ILookup(Of String, CFOP)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            CFOPs = Contexto.Set(Of CFOP)().AsNoTracking().Where(Function(C) Not C.Inativo).ToList().ToLookup(Function(C) C.Codigo)
        End Using
        Controlador_Movimento.Importando_XML = True
        For Each Linha In Lista_Produtos_Enviados_Encontrados
            Atualiza_Quantidade_Multiplicado_Caixas_Com(Linha)
            Dim Quantidade_Total = Linha.Quantidade_XML * If(Linha.Caixa_Com <= 0, 1D, Linha.Caixa_Com)
            Dim Itens = Itens_Da_Linha(Linha)
            For i = 0 To Itens.Count - 1
                Preencher_Item(Itens(i), Linha.Item_XML, Quantidade_Total, Importar_ICMS, Itens.Take(i))
                Dim Registrado = CFOPs(Itens(i).Linha_Banco_Dados.CFOP_NF).FirstOrDefault()
                If Registrado IsNot Nothing Then
                    With Itens(i).Linha_Banco_Dados
                        .Ordem_CFOP_Prod_NF = Registrado.Ordem : .Codigo_CFOP_Prod_NF = Registrado.Codigo : .Nome_CFOP_Prod_NF = Registrado.Nome
                    End With
                End If
                Controlador_Movimento.Adiciona_Prod_Serv(Itens(i))
            Next
        Next
        Corrigir_Valores_CST_CSOSN_Nao_Utilizada()
    End Sub

    ''' <summary>The items a row brings: its paired item, or one for each grade chosen with the grade's quantity.</summary>
    Private Function Itens_Da_Linha(Linha As Classe_View_Movimento_Prod_Serv_Importacao_Xml) As List(Of Movimento_Item)
        If Linha.Grades.Count = 0 Then Return New List(Of Movimento_Item) From {Linha.Selecionado}
        Dim Itens As New List(Of Movimento_Item)
        For Each Grade In Linha.Grades.Where(Function(G) G.Quantidade > 0)
            Dim Item As New Movimento_Item_Importacao_XML(Controlador_Movimento.Controlador_Itens)
            Item.Linha_Banco_Dados = Grade
            Item.Quantidade = Grade.Quantidade
            Itens.Add(Item)
        Next
        Return Itens
    End Function

    ''' <summary>
    ''' The XML item's unit price (its value over the entry's whole quantity), the item's share of
    ''' its discount, freight and other expenses (and of its ICMS base and value), the CFOP of entry and taxes on the item (its
    ''' quantity is set already). Anteriores are the det's items filled before this one: the one that completes the det's
    ''' quantity takes what they left, so that the shares add up to the det's.
    ''' </summary>
    Public Shared Sub Preencher_Item(Item As Movimento_Item, Det As nfeProc.Tdet, Quantidade_Total As Decimal, Importar_ICMS As Boolean, Optional Anteriores As IEnumerable(Of Movimento_Item) = Nothing)
        If Det Is Nothing OrElse Quantidade_Total <= 0 Then Exit Sub
        Dim Antes = If(Anteriores, New List(Of Movimento_Item)).ToList()
        Dim Ultimo = Antes.Sum(Function(I) I.Quantidade) + Item.Quantidade >= Quantidade_Total
        Dim Parte = Function(Valor As Decimal, Campo As Func(Of View_Movimento_Prod_Serv, Decimal)) _
                        If(Ultimo, Valor - Antes.Sum(Function(I) Campo(I.Linha_Banco_Dados)), Math.Round(Valor * Item.Quantidade / Quantidade_Total, 2))
        Item.Preco_Unitario = Math.Round(Det.prod.vProd / Quantidade_Total, 4)
        Item.Desconto_Valor = Parte(Det.prod.vDesc, Function(L) L.Desconto_Valor)
        With Item.Linha_Banco_Dados
            .Frete_Valor = Parte(Det.prod.vFrete, Function(L) L.Frete_Valor)
            .Despesa_Acessoria = Parte(Det.prod.vOutro, Function(L) L.Despesa_Acessoria)
            .CFOP_NF = CFOP_Entrada(Det.prod.CFOP)
            If Det.imposto Is Nothing Then Exit Sub
            If Importar_ICMS AndAlso Det.imposto.ICMS IsNot Nothing AndAlso Det.imposto.ICMS.Grupo IsNot Nothing Then
                Dim G = Det.imposto.ICMS.Grupo
                .ICMS_CST_CSOSN = If(String.IsNullOrEmpty(G.CSOSN), G.CST, G.CSOSN)
                .ICMS_Normal_Base = Parte(G.vBC, Function(L) L.ICMS_Normal_Base)
                .ICMS_Normal_Percentual = G.pICMS
                .ICMS_Normal_Valor = Parte(G.vICMS, Function(L) L.ICMS_Normal_Valor)
            End If
            If Det.imposto.IPI IsNot Nothing AndAlso Det.imposto.IPI.IPITrib IsNot Nothing Then .IPI_CST = Det.imposto.IPI.IPITrib.CST
            If Det.imposto.PIS IsNot Nothing Then
                Dim P = If(Det.imposto.PIS.PISAliq, If(Det.imposto.PIS.PISOutr, Det.imposto.PIS.PISNT))
                If P IsNot Nothing Then .PIS_COFINS_CST = P.CST
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clears, on the purchase's items, the ICMS code of the regime the supplier does not use: a CST
    ''' (2 digits) for a supplier of the Simples Nacional (CRT 1), a CSOSN (3 digits) for another.
    ''' </summary>
    Public Sub Corrigir_Valores_CST_CSOSN_Nao_Utilizada()
        Dim Simples = Controlador_Movimento.Linha IsNot Nothing AndAlso Controlador_Movimento.Linha.CRT = "1"
        For Each Item In Controlador_Movimento.Controlador_Itens.Lista_Tipo
            Item.Linha_Banco_Dados.ICMS_CST_CSOSN = Codigo_ICMS_Do_Regime(Item.Linha_Banco_Dados.ICMS_CST_CSOSN, Simples)
        Next
    End Sub

    ''' <summary>The ICMS code kept for the regime: a CSOSN only under the Simples Nacional, a CST only outside it ("" otherwise).</summary>
    Public Shared Function Codigo_ICMS_Do_Regime(Codigo As String, Simples_Nacional As Boolean) As String
        Dim Texto = If(Codigo, "").Trim()
        If Texto = "" Then Return ""
        If Simples_Nacional Then Return If(Texto.Length = 3, Texto, "")
        Return If(Texto.Length <= 2, Texto, "")
    End Function

End Class
