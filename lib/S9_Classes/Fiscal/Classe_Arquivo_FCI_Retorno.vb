Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The return of the FCI file (screen UC_Arquivo_FCI_Retorno): Carregar_Arquivo_Retorno reads the numbered sheets
''' (records 5020 with their FCI number) of the file Caminho_Arquivo and finds each product by its code; Gravar gives
''' each product its FCI number with the import content the sheet states (a row of Prod_Serv_FCI dated today).
''' Both return the error to show, empty when all went well.
''' </summary>
Public Class Classe_Arquivo_FCI_Retorno
    Inherits BindableBase

    Private ReadOnly _Fichas As New List(Of Prod_Serv_FCI)

    Private _Caminho_Arquivo As String = ""
    Public Property Caminho_Arquivo As String
        Get
            Return _Caminho_Arquivo
        End Get
        Set(value As String)
            SetProperty(_Caminho_Arquivo, value)
        End Set
    End Property

    Public Function Carregar_Arquivo_Retorno() As Task(Of String)
        Dim Caminho = Caminho_Arquivo
        Return Task.Run(Function()
                            _Fichas.Clear()
                            Try
                                Return Ler_Fichas(Caminho)
                            Catch ex As Exception
                                Return ex.Message
                            End Try
                        End Function)
    End Function

    Private Function Ler_Fichas(Caminho As String) As String
        If String.IsNullOrWhiteSpace(Caminho) Then Return "Informe o arquivo de retorno da FCI."
        If Not File.Exists(Caminho) Then Return "O arquivo informado não foi encontrado."
        Dim Fichas = (From Linha In File.ReadAllLines(Caminho, Encoding.GetEncoding("ISO-8859-1"))
                      Let Campos = Linha.Split("|"c)
                      Where Campos(0) = "5020" AndAlso Campos.Length > 9 AndAlso Campos(9).Trim() <> ""
                      Select Codigo = Campos(3).Trim(), FCI = Campos(9).Trim(),
                             Percentual = Decimal.Parse(Campos(8), NumberStyles.Number, New CultureInfo("pt-BR"))).ToList()
        If Fichas.Count = 0 Then Return "O arquivo não é um retorno da FCI: nenhuma ficha tem o número da FCI."
        Dim Codigos = Fichas.Select(Function(F) F.Codigo).Distinct().ToList()
        Dim Produtos As Dictionary(Of String, Integer)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Produtos = Contexto.Set(Of Prod_Serv)().Where(Function(P) Codigos.Contains(P.Codigo)).
                           Select(Function(P) New With {P.Codigo, P.Ordem}).ToList().
                           GroupBy(Function(P) P.Codigo).ToDictionary(Function(G) G.Key, Function(G) G.First().Ordem)
        End Using
        Dim Hoje = Date.Today
        For Each Ficha In Fichas.Where(Function(F) Produtos.ContainsKey(F.Codigo))
            _Fichas.Add(New Prod_Serv_FCI With {.Ordem_Prod_Serv = Produtos(Ficha.Codigo), .FCI = Ficha.FCI, .Percentual = Ficha.Percentual, .Data = Hoje})
        Next
        Dim Nao_Cadastrados = Codigos.Where(Function(C) Not Produtos.ContainsKey(C)).ToList()
        If Nao_Cadastrados.Count > 0 Then Return "Produtos do arquivo não cadastrados: " & String.Join(", ", Nao_Cadastrados)
        Return ""
    End Function

    ''' <summary>Saves the FCI numbers read; a number the product already has is kept once.</summary>
    Public Function Gravar() As Task(Of String)
        Return Task.Run(Function()
                            If _Fichas.Count = 0 Then Return "Carregue um arquivo de retorno da FCI com fichas de produtos cadastrados."
                            Try
                                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                    For Each Ficha In _Fichas
                                        Dim Produto = Ficha.Ordem_Prod_Serv
                                        Dim Numero = Ficha.FCI
                                        If Not Contexto.Set(Of Prod_Serv_FCI)().Any(Function(F) F.Ordem_Prod_Serv = Produto AndAlso F.FCI = Numero) Then
                                            Contexto.Set(Of Prod_Serv_FCI)().Add(Ficha)
                                        End If
                                    Next
                                    Contexto.SaveChanges()
                                End Using
                                _Fichas.Clear()
                                Return ""
                            Catch ex As Exception
                                Return ex.Message
                            End Try
                        End Function)
    End Function

    Public Sub Limpar_Campos()
        _Fichas.Clear()
        Caminho_Arquivo = ""
    End Sub

End Class
