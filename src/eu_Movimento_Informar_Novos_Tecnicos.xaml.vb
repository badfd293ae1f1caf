' Opens the new-technicians screen and hands the caller a Boolean through a shared pending task.
' AbrirTela builds the control with the controller and two technician search controls, then awaits
' Exibir. Cancelling hides the control and completes _Task with False.
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UC_Movimento_Informar_Novos_Tecnicos
    Inherits UserControl

#Region "Eventos"

    Private Async Sub Button_Cancelar_Click(sender As Object, e As RoutedEventArgs)

        Await Ocultar_TelaAsync(Me, 300, 0, True, False, Nothing)
        ' Completed only after the hide animation has been awaited, so the caller resumes once the
        ' control has been hidden.
        Me._Task.SetResult(False)

    End Sub

#End Region

#Region "Funcoes"

    Public Shared Async Function AbrirTela(ByVal Tela_Raiz As Grid, ByVal Tela_Em_Si As Grid, ByVal Controlador As Controlador_Movimento_Nota_Fiscal, ByVal Busca_Tecnico1 As S9_Funcoes.UC_Busca_Funcionarios_Fabricacao, ByVal Busca_Tecnico2 As S9_Funcoes.UC_Busca_Funcionarios_Fabricacao) As Task(Of Boolean)

        Dim nova_tela = New UC_Movimento_Informar_Novos_Tecnicos(Tela_Raiz, Tela_Em_Si, Controlador, Busca_Tecnico1, Busca_Tecnico2)
        Dim resultado = Await nova_tela.Exibir(Tela_Raiz, Tela_Em_Si)

        Return resultado

    End Function

#End Region

End Class
