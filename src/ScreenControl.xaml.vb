Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Funcoes

''' <summary>
''' Lists the open reservations (exits of a reservation operation whose stock was not effected nor
''' undone) of the customer of the movement the controller edits (Controlador.Linha.Ordem_Cli_For),
''' newest first. Voltar closes it and gives the focus back to Retorno_Foco.
''' </summary>
Public Class ScreenControl

    Private ReadOnly _Retorno_Foco As Object

    Public Sub New(Controlador As Object, Retorno_Foco As Object)

        InitializeComponent()

        _Retorno_Foco = Retorno_Foco

        Dim Ordem_Cli_For As Integer = Controlador.Linha.Ordem_Cli_For
        Dim Reserva As String = CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Reserva))

        Using Contexto As New S9DbContext
            Lista_Movimentos.ItemsSource = (From M In Contexto.Set(Of View_Movimento_Pesquisa)()
                                            Where M.Ordem_Cli_For = Ordem_Cli_For AndAlso M.Tipo = Reserva AndAlso
                                                  Not M.Estoque_Efetivado AndAlso Not M.Desefetivado
                                            Order By M.Data Descending
                                            Select M).ToList()
        End Using

    End Sub

    Private Sub Fechar() Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, Foco:=_Retorno_Foco)
    End Sub

    Private Sub ScreenControl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            e.Handled = True
            Fechar()
        End If
    End Sub

End Class
