' Records why the selected deliveries were not delivered. When loaded, the screen takes its
' controller from Tela_Pai, clears the reason fields and binds the controller as its DataContext.
' Saving runs through the save button's validation event: it marks Nfs_Selecionadas as not
' delivered, refreshes the parent's controller, then hides the screen and restores focus to
' Retorno_Foco. Tela_Pai must be set before the screen loads.
Imports System.Windows
Imports S9_Funcoes
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows.Media.Effects
Imports S9_Excecao


Partial Public Class Tela_Motivo_Info

#Region " * Propriedades"


    ''' <summary>
    ''' Tela_Carregada reads this without a null check, so it must be assigned before Loaded fires.
    ''' </summary>
    Public Property Tela_Pai As Tela_Retorno_Entrega


#Region " >Controlador"

    ''' <summary>
    ''' Tipo da Classe Controladora.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Controlador As Classe_Transporte_Retorno_Entrega

#End Region


    ''' <summary>
    ''' Passed unchanged to Altera_Para_Nao_Entregue when saving.
    ''' </summary>
    Public Property Nfs_Selecionadas As List(Of View_Movimento_Entrega)


#Region " >Retorno_Focus"

    ''' <summary>
    ''' Propriedade que retorna o Foco para o Controle passado.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Retorno_Foco As Control

#End Region


#End Region


#Region " * Métodos"


    Sub New()

        InitializeComponent()


    End Sub


#Region " Métodos Internos"

#Region " >Tela_Carregada"

    ''' <summary>
    ''' Inicializa a Tela.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Tela_Carregada() Handles Me.Loaded


        ' The controller comes from the parent screen rather than being created here.
        Controlador = Tela_Pai.Controlador

        ' Clears any reason left from an earlier use before binding, so both fields open empty.
        Controlador.Codigo_Motivo = ""
        Controlador.Outro_Motivo_Descricao = ""

        Me.DataContext = Controlador

        Valor_Motivo_Retorno.Focus()

    End Sub

#End Region


#Region " >Tecla Pressionada"

    ''' <summary>
    ''' Evento executado no momento em que uma tecla é pressionada.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Tela_Motivo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key starts out marked handled, and only Case Else gives unhandled keys back to
        ' WPF.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                If B_Gravar.IsEnabled Then

                    ' F2 moves focus to the save button before triggering its save path.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)

                End If

            Case Key.Escape

                If B_Voltar.IsEnabled Then

                    ' Escape reuses the back handler, whose arguments are unused.
                    B_Voltar_Click(Nothing, Nothing)

                End If

            Case Else
                e.Handled = False


        End Select

    End Sub

#End Region


#End Region


#Region " Métodos Públicos"

#End Region


#End Region


#Region " * Eventos"

#Region " Gravação"

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao


        ' The default control for the error dialog, replaced when the missing field is recognised.
        Dim C As Control = B_Gravar


        Try

            Controlador.Altera_Para_Nao_Entregue(Nfs_Selecionadas)

            ' The parent's controller is refreshed only if the status change did not throw.
            Tela_Pai.Controlador.Atualiza()

            Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub()
                                                         If Retorno_Foco IsNot Nothing Then
                                                             Retorno_Foco.Focus()
                                                         End If
                                                     End Sub)


        Catch campo As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Flags the failure back to the save button through its event arguments.
            e.Ocorreu_Erro = True

            ' Only "Motivo" and "Outro Motivo" are mapped to inputs; any other field name leaves
            ' the dialog on B_Gravar with no field message set.
            Select Case campo.Nome_Campo
                Case "Motivo"
                    C = Valor_Motivo_Retorno
                    Valor_Motivo_Retorno.Mensagem_Erro = campo.Message

                Case "Outro Motivo"
                    C = Valor_Outro_Motivo
                    Valor_Outro_Motivo.Mensagem_Erro = campo.Message

            End Select

            Dim D As New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", campo.Message, , , , , , , C)

        Catch ex As Exception

            e.Ocorreu_Erro = True

            ' Any other error shows its message and returns focus to the save button.
            S9_Funcoes.Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , B_Gravar)

        End Try

    End Sub


#End Region

#Region " Voltar"

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub()
                                                     If Retorno_Foco IsNot Nothing Then
                                                         Retorno_Foco.Focus()
                                                     End If
                                                 End Sub)

    End Sub


#End Region

#End Region


End Class
