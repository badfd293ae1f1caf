Imports S9_Classe_Dados
Imports S9_Funcoes

''' <summary>
''' The last steps (general log entries, newest first) of the employee open on the employees
''' screen.
''' </summary>
Public Class UC_Funcionarios_Ultimos_Passos_Log

    ''' <summary>How many log entries are listed.</summary>
    Private Const Quantidade_Passos As Integer = 200

    Public Sub New(Tela_Pai As FrameworkElement)

        InitializeComponent()

        Dim Ordem_Funcionario As Integer = CType(Tela_Pai, Object).Controlador.Linha.Ordem

        Using Contexto As New S9DbContext
            Grade_Log.ItemsSource = (From L In Contexto.Set(Of Log_Geral)()
                                     Where L.Ordem_Funcionario = Ordem_Funcionario
                                     Order By L.Data_Hora Descending
                                     Select L).Take(Quantidade_Passos).ToList()
        End Using

    End Sub

    Private Sub Fechar() Handles B_Fechar_Ultimos_Passos_Log_Grade.Click
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    Private Sub UC_Funcionarios_Ultimos_Passos_Log_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            e.Handled = True
            Fechar()
        End If
    End Sub

End Class
