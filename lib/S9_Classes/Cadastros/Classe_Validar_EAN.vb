Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The check of the products' bar codes: Pesquisar lists in Result2 the active products whose EAN (Cod_Fornec6,
''' "Código Barras (EAN)" of the register) is filled and is not a valid GTIN (8, 12, 13 or 14 digits with the right
''' check digit); TituloDaTela tells how many were found.
''' </summary>
Public Class Classe_Validar_EAN
    Inherits BindableBase

    Private _Result2 As New ObservableCollection(Of Validar_EAN_Invalido)
    Public Property Result2 As ObservableCollection(Of Validar_EAN_Invalido)
        Get
            Return _Result2
        End Get
        Set(value As ObservableCollection(Of Validar_EAN_Invalido))
            SetProperty(_Result2, value)
        End Set
    End Property

    Private _TituloDaTela As String = "Validar EAN"
    Public Property TituloDaTela As String
        Get
            Return _TituloDaTela
        End Get
        Set(value As String)
            SetProperty(_TituloDaTela, value)
        End Set
    End Property

    ''' <summary>Reads the products again and lists those whose EAN is not valid, by code.</summary>
    Public Sub Pesquisar()
        Dim Lista As New ObservableCollection(Of Validar_EAN_Invalido)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().
                Where(Function(P) Not P.Inativo AndAlso P.Cod_Fornec6 IsNot Nothing AndAlso P.Cod_Fornec6 <> "").ToList()
            Dim Invalidos = Produtos.Where(Function(P) Not EAN_Valido(P.Cod_Fornec6)).OrderBy(Function(P) P.Codigo_Ordenacao).ThenBy(Function(P) P.Codigo).ToList()
            If Invalidos.Count > 0 Then
                Dim Unidades = Contexto.Set(Of Unidades_Venda)().AsNoTracking().ToDictionary(Function(U) U.Ordem, Function(U) U.Codigo)
                Dim Ncms = Contexto.Set(Of NCM)().AsNoTracking().ToDictionary(Function(N) N.Ordem, Function(N) N.Codigo)
                For Each P In Invalidos
                    Dim Unidade As String = Nothing
                    Dim Ncm As String = Nothing
                    Unidades.TryGetValue(P.Ordem_Unidade_Venda, Unidade)
                    Ncms.TryGetValue(P.Ordem_NCM, Ncm)
                    Lista.Add(New Validar_EAN_Invalido With {
                        .Ordem = P.Ordem,
                        .Codigo = P.Codigo,
                        .EAN = P.Cod_Fornec6,
                        .Ncm = Ncm,
                        .ProdutoFiscal = New Validar_EAN_Produto_Fiscal With {.Cod_Prod = P.Codigo, .Descricao = P.Nome, .Unidade_medida = Unidade}})
                Next
            End If
        End Using
        Result2 = Lista
        TituloDaTela = If(Lista.Count = 0, "Validar EAN - nenhum produto com EAN inválido",
                          "Validar EAN - " & Lista.Count & If(Lista.Count = 1, " produto com EAN inválido", " produtos com EAN inválido"))
    End Sub

    ''' <summary>
    ''' True when the code is a GTIN: 8, 12, 13 or 14 digits whose last one is the check digit (the others weighed 3
    ''' and 1 alternately from the right, the digit completing the sum to a multiple of 10).
    ''' </summary>
    Public Shared Function EAN_Valido(Codigo As String) As Boolean
        If Codigo Is Nothing Then Return False
        Codigo = Codigo.Trim()
        If Not {8, 12, 13, 14}.Contains(Codigo.Length) OrElse Not Codigo.All(Function(C) C >= "0"c AndAlso C <= "9"c) Then Return False
        Dim Soma = 0
        For I = Codigo.Length - 2 To 0 Step -1
            Dim Peso = If((Codigo.Length - 2 - I) Mod 2 = 0, 3, 1)
            Soma += (AscW(Codigo(I)) - AscW("0"c)) * Peso
        Next
        Return (10 - Soma Mod 10) Mod 10 = AscW(Codigo(Codigo.Length - 1)) - AscW("0"c)
    End Function

End Class
