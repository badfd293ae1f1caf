Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports S9_Classe_Dados

''' <summary>
''' The products listed by the price change with their prices in the tables chosen. Typing a row's price of table 2
''' sets its percentage over table 1, typing the percentage sets the price of table 2, and a new price of table 1 moves
''' the price of table 2 when the row keeps the percentage (Manter_Percentual), else its percentage; prices and
''' percentages are rounded to cents. Alteracoes gives the prices that differ from the stored ones.
''' </summary>
Public Class Classe_Alteracao_Preco_Lista_Produtos
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Nomes_Tabelas As Dictionary(Of Integer, String)
    Private _Recalculando As Boolean

    Public ReadOnly Property Lista As New ObservableCollection(Of View_Prod_Serv_Alteracao_Precos)

    Public Sub New(Nomes_Tabelas As Dictionary(Of Integer, String), Linhas As IEnumerable(Of View_Prod_Serv_Alteracao_Precos))
        _Nomes_Tabelas = Nomes_Tabelas
        For Each Linha In Linhas
            AddHandler Linha.PropertyChanged, AddressOf Linha_Alterada
            Lista.Add(Linha)
        Next
    End Sub

    Public Function Retorna_Nome_Tabela_Preco(Ordem_Tabela_Preco As Integer) As String
        Dim Nome As String = Nothing
        Return If(_Nomes_Tabelas.TryGetValue(Ordem_Tabela_Preco, Nome), Nome, "")
    End Function

    Public Shared Function Calcular_Preco(Preco_Base As Decimal, Percentual As Decimal) As Decimal
        Return Math.Max(0D, Math.Round(Preco_Base * (1D + Percentual / 100D), 2, MidpointRounding.AwayFromZero))
    End Function

    Public Shared Function Calcular_Percentual(Preco_Base As Decimal, Preco As Decimal) As Decimal
        If Preco_Base = 0 Then Return 0D
        Return Math.Round((Preco / Preco_Base - 1D) * 100D, 2, MidpointRounding.AwayFromZero)
    End Function

    Private Sub Linha_Alterada(sender As Object, e As PropertyChangedEventArgs)
        If _Recalculando Then Exit Sub
        Dim Linha = DirectCast(sender, View_Prod_Serv_Alteracao_Precos)
        _Recalculando = True
        Try
            Select Case e.PropertyName
                Case "Preco_Tabela1"
                    If Linha.Manter_Percentual Then
                        Linha.Preco_Tabela2 = Calcular_Preco(Linha.Preco_Tabela1, Linha.Percentual_Tabela2)
                    Else
                        Linha.Percentual_Tabela2 = Calcular_Percentual(Linha.Preco_Tabela1, Linha.Preco_Tabela2)
                    End If
                Case "Preco_Tabela2"
                    Linha.Percentual_Tabela2 = Calcular_Percentual(Linha.Preco_Tabela1, Linha.Preco_Tabela2)
                Case "Percentual_Tabela2"
                    Linha.Preco_Tabela2 = Calcular_Preco(Linha.Preco_Tabela1, Linha.Percentual_Tabela2)
            End Select
        Finally
            _Recalculando = False
        End Try
    End Sub

    ''' <summary>The products (Ordem) whose price typed for table 1 (Tabela2 = False) or table 2 differs from the stored one, with that price.</summary>
    Public Function Alteracoes(Tabela2 As Boolean) As Dictionary(Of Integer, Decimal)
        Return Lista.Where(Function(L) If(Tabela2, L.Preco_Tabela2 <> L.Preco_Tabela2_Atual, L.Preco_Tabela1 <> L.Preco_Tabela1_Atual)).
                     GroupBy(Function(L) L.Ordem).ToDictionary(Function(G) G.Key, Function(G) If(Tabela2, G.First().Preco_Tabela2, G.First().Preco_Tabela1))
    End Function

    ''' <summary>Takes the prices written as the stored ones.</summary>
    Public Sub Confirmar_Gravados()
        For Each Linha In Lista
            Linha.Preco_Tabela1_Atual = Linha.Preco_Tabela1
            Linha.Preco_Tabela2_Atual = Linha.Preco_Tabela2
        Next
    End Sub

End Class
