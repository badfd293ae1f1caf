Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Funcoes

''' <summary>
''' Lists the overdue receivables (open, due before today) of the customer of the movement the
''' controller edits (Controlador.Linha.Ordem_Cli_For), with their total. Voltar closes it and
''' gives the focus back to Retorno_Foco.
''' </summary>
Public Class DebitWarningPanel

    Private ReadOnly _Retorno_Foco As Object

    Public Sub New(Controlador As Object, Retorno_Foco As Object)

        InitializeComponent()

        _Retorno_Foco = Retorno_Foco

        Dim Ordem_Cli_For As Integer = Controlador.Linha.Ordem_Cli_For
        Dim Receber As String = Ex_Enumeradores.Ler_Codigo(Financeiro.Pagar_Receber.Receber)
        Dim Em_Aberto As String = Ex_Enumeradores.Ler_Codigo(Financeiro.Situacao_Conta.Em_Aberto)
        Dim Hoje = Date.Today

        Using Contexto As New S9DbContext
            Dim Contas = (From C In Contexto.Set(Of Financeiro_Contas)()
                          Where C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Pagar_Receber = Receber AndAlso
                                C.Situacao = Em_Aberto AndAlso C.Data_Vencimento < Hoje
                          Order By C.Data_Vencimento
                          Select C).ToList()
            Lista_Contas.ItemsSource = Contas
            Texto_Total.Text = "Total em atraso: " & Contas.Sum(Function(C) C.Valor_Total).ToString("N2")
        End Using

    End Sub

    Private Sub Fechar() Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, Foco:=_Retorno_Foco)
    End Sub

    Private Sub DebitWarningPanel_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            e.Handled = True
            Fechar()
        End If
    End Sub

End Class
