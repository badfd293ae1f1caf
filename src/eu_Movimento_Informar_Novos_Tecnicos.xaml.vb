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

    ''' <summary>
    ''' Validation runs before the hide animation, so any failure keeps the dialog open. The
    ''' awaiting caller gets True only after a successful close.
    ''' </summary>
    Private Async Sub Button_Confirmar_Valor_Click(sender As Object, e As RoutedEventArgs)

        Dim Mensagem As String = ""
        ' Focus goes back to the confirm button unless a specific technician field failed.
        Dim Controle_Foco As UIElement = Me.Button_Confirmar_Valor

        Try
            Me._Controlador.Validar_Tecnicos()
            Await Ocultar_TelaAsync(Me, 300, 0, True, False, Nothing)
            Me._Task.SetResult(True)
        Catch ex As Campo_Obrigatorio_Branco
            Mensagem = ex.Message
            ' These labels must match exactly the field names reported by Validar_Tecnicos.
            ' Any other name leaves the focus on the button.
            Select Case ex.Nome_Campo
                Case "Técnico 1"
                    Controle_Foco = Me.Busca_Tecnico1
                    Me.Busca_Tecnico1.Mensagem_Erro = ex.Message
                Case "Técnico 2"
                    Controle_Foco = Me.Busca_Tecnico2
                    Me.Busca_Tecnico2.Mensagem_Erro = ex.Message
            End Select
        Catch ex As Exception
            Mensagem = ex.Message
        End Try

        ' The message is shown here rather than inside Catch because VB does not allow Await
        ' in a Catch block. An empty Mensagem means validation passed.
        If Not String.IsNullOrEmpty(Mensagem) Then
            Await Dialogo.ExibirAsync(Me.Tela_Raiz_Informar_Novos_Tecnicos,
                                      Me.Tela_Em_Si_Informar_Novos_Tecnicos,
                                      "Atenção",
                                      Mensagem,
                                      Nothing,
                                      Nothing,
                                      False,
                                      "",
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Normal,
                                      Nothing, Controle_Foco,
                                      "", TextAlignment.Center, False, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Cancelling also waits for the hide animation, then reports False to the caller.
    ''' </summary>
    Private Async Sub Button_Cancelar_Click(sender As Object, e As RoutedEventArgs)

        Await Ocultar_TelaAsync(Me, 300, 0, True, False, Nothing)
        Me._Task.SetResult(False)

    End Sub

#End Region

#Region "Funcoes"

    ''' <summary>
    ''' Builds the dialog and waits for it. The result is True when the technicians are
    ''' confirmed and False when cancelled.
    ''' </summary>
    Public Shared Async Function AbrirTela(ByVal Tela_Raiz As Grid, ByVal Tela_Em_Si As Grid, ByVal Controlador As Controlador_Movimento_Nota_Fiscal, ByVal Busca_Tecnico1 As S9_Funcoes.UC_Busca_Funcionarios_Fabricacao, ByVal Busca_Tecnico2 As S9_Funcoes.UC_Busca_Funcionarios_Fabricacao) As Task(Of Boolean)

        Dim nova_tela = New UC_Movimento_Informar_Novos_Tecnicos(Tela_Raiz, Tela_Em_Si, Controlador, Busca_Tecnico1, Busca_Tecnico2)
        Dim resultado = Await nova_tela.Exibir(Tela_Raiz, Tela_Em_Si)

        Return resultado

    End Function

#End Region

End Class
