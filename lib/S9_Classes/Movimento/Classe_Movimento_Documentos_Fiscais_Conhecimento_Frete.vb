Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The freight bills (conhecimentos de frete) of a movement's goods: each bill is a fiscal document
''' of the movement (Controlador_Documentos_Fiscais.Linha: model, series, sub-series, number, date)
''' with its freight row (Linha: carrier, CFOP, value, taxes). Pesquisar lists those of a movement in
''' Lista_Itens; Gravar_Linha writes the bill being typed; Remover_Notas removes bills.
''' </summary>
Public Class Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete
    Inherits S9Classe_Dados(Of Movimento_Conhecimento_Frete)

    ''' <summary>A bill as the list of the movement's freight bills shows it.</summary>
    Public Class Movimento_Conhecimento_Frete_Grid
        Public Property Ordem_Movimento_Documentos_Fiscais As Integer
        Public Property Transp_Codigo As String
        Public Property Transp_Nome As String
        Public Property Modelo As String
        Public Property Serie As String
        Public Property Subserie As String
        Public Property Numero As String
        Public Property CFOP As CFOP
        Public Property Emissao As Date?
        Public Property Modalidade_Frete As String
        Public Property Cancelada As Boolean
        Public Property Id_Conhecimento As String
        Public Property Valor As Decimal
        Public Property Valor_Desconto As Decimal
        Public Property Codigo_Base_PIS_COFINS As String
        Public Property Observacao_Fiscal As String

        ''' <summary>CIF, FOB or REB, as the freight modality reads.</summary>
        Public ReadOnly Property Modalidade_Frete_Descricao As String
            Get
                Select Case Modalidade_Frete
                    Case "0" : Return "CIF"
                    Case "1" : Return "FOB"
                    Case "2" : Return "REB"
                    Case Else : Return ""
                End Select
            End Get
        End Property
    End Class

    Private _Lista_Itens As New ObservableCollection(Of Movimento_Conhecimento_Frete_Grid)
    Private _Item_Selecionado As Movimento_Conhecimento_Frete_Grid
    Private _Detalhe_Transportadora As Detalhes_Sub_Tabela(Of Frete)
    Private _Detalhe_CFOP As Detalhes_Sub_Tabela(Of CFOP)
    Private _Controlador_Documentos_Fiscais As Classe_Movimento_Documentos_Fiscais

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The movement whose bills are typed.</summary>
    Public Property Ordem_Movimento As Integer

    ''' <summary>The movement's bills, read by Pesquisar.</summary>
    Public ReadOnly Property Lista_Itens As ObservableCollection(Of Movimento_Conhecimento_Frete_Grid)
        Get
            Return _Lista_Itens
        End Get
    End Property

    Public Property Item_Selecionado As Movimento_Conhecimento_Frete_Grid
        Get
            Return _Item_Selecionado
        End Get
        Set(value As Movimento_Conhecimento_Frete_Grid)
            _Item_Selecionado = value
            Envia_Propriedade_Alterada("Item_Selecionado")
        End Set
    End Property

    ''' <summary>The document row of the bill being typed.</summary>
    Public ReadOnly Property Controlador_Documentos_Fiscais As Classe_Movimento_Documentos_Fiscais
        Get
            If _Controlador_Documentos_Fiscais Is Nothing Then _Controlador_Documentos_Fiscais = New Classe_Movimento_Documentos_Fiscais
            Return _Controlador_Documentos_Fiscais
        End Get
    End Property

    ''' <summary>The carrier of the bill (a row of Frete, by its code).</summary>
    Public ReadOnly Property Detalhe_Transportadora As Detalhes_Sub_Tabela(Of Frete)
        Get
            If _Detalhe_Transportadora Is Nothing Then
                _Detalhe_Transportadora = New Detalhes_Sub_Tabela(Of Frete)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_Transportadora.Valor_SalvarChanged,
                    Sub() If Linha IsNot Nothing Then Linha.Ordem_Frete = CInt(If(_Detalhe_Transportadora.Valor_Salvar, 0))
            End If
            Return _Detalhe_Transportadora
        End Get
    End Property

    ''' <summary>The CFOP of the bill.</summary>
    Public ReadOnly Property Detalhe_CFOP As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP Is Nothing Then
                _Detalhe_CFOP = New Detalhes_Sub_Tabela(Of CFOP)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_CFOP.Valor_SalvarChanged,
                    Sub() If Linha IsNot Nothing Then Linha.Ordem_CFOP = CInt(If(_Detalhe_CFOP.Valor_Salvar, 0))
            End If
            Return _Detalhe_CFOP
        End Get
    End Property

    ''' <summary>A new bill of the movement, with no carrier, CFOP or document data.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Movimento = Ordem_Movimento
        Controlador_Documentos_Fiscais.Nova_Linha()
        Controlador_Documentos_Fiscais.Linha.Ordem_Movimento = Ordem_Movimento
        Detalhe_Transportadora.Inicializar()
        Detalhe_CFOP.Inicializar()
    End Sub

    ''' <summary>Clears the bill being typed (a new one).</summary>
    Public Sub Limpar_Dados()
        Nova_Linha()
        Item_Selecionado = Nothing
    End Sub

    ''' <summary>Reads the bill of the document key given into the bill being typed.</summary>
    Public Overloads Function Acha1(Ordem_Movimento_Documentos_Fiscais As Integer) As Boolean
        If Not Acha1(Function(C) C.Ordem_Movimento_Documentos_Fiscais = Ordem_Movimento_Documentos_Fiscais, Nothing, True) Then Return False
        Controlador_Documentos_Fiscais.Acha1(CLng(Ordem_Movimento_Documentos_Fiscais), Nothing, True)
        Detalhe_Transportadora.Valor_Salvar = If(Linha.Ordem_Frete = 0, Nothing, CObj(Linha.Ordem_Frete))
        Detalhe_CFOP.Valor_Salvar = If(Linha.Ordem_CFOP = 0, Nothing, CObj(Linha.Ordem_CFOP))
        Return True
    End Function

    ''' <summary>
    ''' Refuses a bill without carrier, model, number, CFOP, date, value or ICMS CST, and one whose
    ''' carrier, model, series, sub-series and number another bill of the list already has.
    ''' </summary>
    Public Shared Sub Validar(Conhecimento As Movimento_Conhecimento_Frete, Documento As Movimento_Documentos_Fiscais,
                              Outros As IEnumerable(Of Movimento_Conhecimento_Frete_Grid), Codigo_Transportadora As String)
        If Conhecimento.Ordem_Frete = 0 Then Throw New Campo_Obrigatorio_Branco("Transportadora", "Informe a transportadora.")
        If String.IsNullOrWhiteSpace(Documento.Modelo) Then Throw New Campo_Obrigatorio_Branco("Modelo", "Informe o modelo da nota de frete.")
        If String.IsNullOrWhiteSpace(Documento.Numero) Then Throw New Campo_Obrigatorio_Branco("Número", "Informe o número da nota de frete.")
        If Conhecimento.Ordem_CFOP = 0 Then Throw New Campo_Obrigatorio_Branco("CFOP", "Informe o CFOP da nota de frete.")
        If Documento.Data_Emissao Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data", "Informe a data de emissão da nota de frete.")
        If Conhecimento.Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor", "Informe o valor do frete.")
        If String.IsNullOrWhiteSpace(Conhecimento.ICMS_CST) Then Throw New Campo_Obrigatorio_Branco("CST ICMS", "Informe o CST do ICMS do frete.")
        Dim Mesmo = Function(A As String, B As String) If(A, "").Trim = If(B, "").Trim
        If Outros.Any(Function(O) O.Ordem_Movimento_Documentos_Fiscais <> Documento.Ordem AndAlso Mesmo(O.Transp_Codigo, Codigo_Transportadora) AndAlso
                                   Mesmo(O.Modelo, Documento.Modelo) AndAlso Mesmo(O.Serie, Documento.Serie) AndAlso
                                   Mesmo(O.Subserie, Documento.SubSerie) AndAlso Mesmo(O.Numero, Documento.Numero)) Then
            Throw New Valor_Ja_Esta_na_Lista("Modelo", "Já foi inserido uma nota com essa combinação de Transportadora, Modelo, Série, Subsérie e Número.")
        End If
    End Sub

    ''' <summary>Checks and writes the bill being typed: its document row, then its freight row.</summary>
    Public Overrides Sub Gravar_Linha()
        Dim Documento = Controlador_Documentos_Fiscais.Linha
        Validar(Linha, Documento, Lista_Itens, CStr(If(Detalhe_Transportadora.Valor_Chave, "")))
        Documento.Ordem_Movimento = Ordem_Movimento
        Documento.Tipo_Documento = "Conhecimento de Frete"
        Controlador_Documentos_Fiscais.Gravar_Linha()
        Linha.Ordem_Movimento = Ordem_Movimento
        Linha.Ordem_Movimento_Documentos_Fiscais = Documento.Ordem
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Lists the bills of the movement in Lista_Itens.</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        Dim Itens As List(Of Movimento_Conhecimento_Frete_Grid)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Itens = (From C In Contexto.Set(Of Movimento_Conhecimento_Frete)()
                     Join D In Contexto.Set(Of Movimento_Documentos_Fiscais)() On C.Ordem_Movimento_Documentos_Fiscais Equals D.Ordem
                     Group Join T In Contexto.Set(Of Frete)() On C.Ordem_Frete Equals T.Ordem Into Transportadoras = Group
                     From T In Transportadoras.DefaultIfEmpty()
                     Group Join F In Contexto.Set(Of CFOP)() On C.Ordem_CFOP Equals F.Ordem Into CFOPs = Group
                     From F In CFOPs.DefaultIfEmpty()
                     Where C.Ordem_Movimento = Ordem_Movimento
                     Order By D.Data_Emissao, D.Numero
                     Select New Movimento_Conhecimento_Frete_Grid With {
                         .Ordem_Movimento_Documentos_Fiscais = D.Ordem, .Transp_Codigo = T.Codigo, .Transp_Nome = T.Nome,
                         .Modelo = D.Modelo, .Serie = D.Serie, .Subserie = D.SubSerie, .Numero = D.Numero, .CFOP = F,
                         .Emissao = D.Data_Emissao, .Modalidade_Frete = C.Modalidade_Frete, .Cancelada = C.Cancelada,
                         .Id_Conhecimento = C.Id_Conhecimento, .Valor = C.Valor, .Valor_Desconto = C.Valor_Desconto,
                         .Codigo_Base_PIS_COFINS = C.Codigo_Base_PIS_COFINS, .Observacao_Fiscal = C.Observacao_Fiscal}).ToList()
        End Using
        _Lista_Itens.Clear()
        For Each Item In Itens
            _Lista_Itens.Add(Item)
        Next
    End Sub

    ''' <summary>Removes the bills given (their freight and document rows) and lists the movement's bills again.</summary>
    Public Sub Remover_Notas(Notas As IEnumerable(Of Movimento_Conhecimento_Frete_Grid))
        Dim Chaves = Notas.Select(Function(N) N.Ordem_Movimento_Documentos_Fiscais).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Conhecimentos = Contexto.Set(Of Movimento_Conhecimento_Frete)()
            Conhecimentos.RemoveRange(Conhecimentos.Where(Function(C) Chaves.Contains(C.Ordem_Movimento_Documentos_Fiscais)))
            Dim Documentos = Contexto.Set(Of Movimento_Documentos_Fiscais)()
            Documentos.RemoveRange(Documentos.Where(Function(D) Chaves.Contains(D.Ordem)))
            Contexto.SaveChanges()
        End Using
        Pesquisar(Ordem_Movimento)
    End Sub

    ''' <summary>Removes every bill of the movement.</summary>
    Public Sub Remover_Todas_Notas()
        Remover_Notas(Lista_Itens.ToList())
    End Sub

End Class
