Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Funcoes

''' <summary>
''' Lists the open purchase orders (entries of a purchase order operation whose stock was not effected
''' nor undone) of the supplier of the movement the controller edits (Controlador.Linha.Ordem_Cli_For),
''' newest first. Voltar closes it and gives the focus back to Retorno_Foco.
''' </summary>
Public Class SecondaryScreen

    Private ReadOnly _Retorno_Foco As Object

    Public Sub New(Controlador As Object, Retorno_Foco As Object)

        InitializeComponent()

        _Retorno_Foco = Retorno_Foco

        Dim Ordem_Cli_For As Integer = Controlador.Linha.Ordem_Cli_For
        Dim Pedidos As String() = {CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Pedido_Compra)), CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Pedido_de_Compra))}

        Using Contexto As New S9DbContext
            Lista_Movimentos.ItemsSource = (From M In Contexto.Set(Of View_Movimento_Pesquisa)()
                                            Where M.Ordem_Cli_For = Ordem_Cli_For AndAlso Pedidos.Contains(M.Tipo) AndAlso
                                                  Not M.Estoque_Efetivado AndAlso Not M.Desefetivado
                                            Order By M.Data Descending
                                            Select M).ToList()
        End Using

    End Sub

    Private Sub Fechar() Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, Foco:=_Retorno_Foco)
    End Sub

    Private Sub SecondaryScreen_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            e.Handled = True
            Fechar()
        End If
    End Sub

End Class
