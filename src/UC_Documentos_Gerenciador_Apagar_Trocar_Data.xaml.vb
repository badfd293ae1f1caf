' Code-behind for a panel that applies a date change to the documents selected in the parent
' screen's UC_Apagar grid. Confirming hands a copy of that selection to the parent's controller.
' It then reruns Pesquisar behind the waiting indicator and hides the panel as Cancel does. Errors
' show in a dialog whose focus depends on the failing field, and Tela_Pai must be assigned first.
Option Explicit On
Option Strict On
Option Infer Off

Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes

Public Class UC_Documentos_Gerenciador_Apagar_Trocar_Data

#Region "Declarações"

    ' ---------------------------------------------------------------------------------
    ' Declarações da classe
    ' ---------------------------------------------------------------------------------

    ' ------------------------------------------------------------------------------------------------------------------------
    '   Lista tela pai
    ' ------------------------------------------------------------------------------------------------------------------------
    Public Property Tela_Pai() As Tela_Documentos_Gerenciador
#End Region

#Region "Sub's e Funções"

    Public Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

#Region "UC"

    ''' <summary>
    ''' Guards the initial focus so it happens only on the first Loaded, since Loaded can fire again
    ''' when the control re-enters the visual tree.
    ''' </summary>
    Dim _Inicializado As Boolean = False
    Private Sub UC_Documentos_Gerenciador_Apagar_Trocar_Data_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Not _Inicializado Then
            _Inicializado = True

            Data_Alterar.Focus()
        End If
    End Sub

    ''' <summary>
    ''' F2 confirms and Escape cancels, each only while its button is enabled; other keys stay
    ''' unhandled and keep routing.
    ''' </summary>
    Private Sub UC_Documentos_Gerenciador_Apagar_Trocar_Data_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_OK.IsEnabled Then
                    B_OK_Click()
                End If
            Case Key.Escape
                If B_Cancelar.IsEnabled Then
                    B_Cancelar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

    Private Sub B_OK_Click() Handles B_OK.Click

        Dim _Mensagem As String = ""
        Dim _Controle_Foco As System.Windows.Controls.Control = CType(B_OK, Control)

        Try
            Tela_Pai.Controlador.Alterar_Documentos_Data_Selecionada(New List(Of View_Documentos)(Tela_Pai.UC_Apagar.DataGrid_Documentos.SelectedItems.Cast(Of View_Documentos)))

            Tela_Pai.Insere_Espera_Circular_Pesquisa()
            Tela_Pai.Controlador.Pesquisar()

            B_Cancelar_Click()

            Exit Sub
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            _Mensagem = ex.Message
            ' Only a blank-field error naming Data Alterar moves focus to the date field and marks
            ' it; other fields keep focus on B_OK.
            If ex.Nome_Campo = "Data Alterar" Then
                _Controle_Foco = Data_Alterar
                Data_Alterar.Mensagem_Erro = ex.Message
            End If

        Catch ex As Exception
            _Mensagem = ex.Message
        End Try

        Dialogo.Exibir(Tela_Pai.Tela_Raiz_Gerenciador,
                      Tela_Pai.Tela_Em_Si_Gerenciador,
                      "Atenção",
                      _Mensagem,
                      Tamanho:=Tamanhos_Dialogo_Modal.Padrao,
                      Botao_Focado:=_Controle_Foco)
    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        ' Hides this panel through Ocultar_Tela and, when it finishes, returns focus to the
        ' parent's B_Buscar; both OK and Escape end here.
        Ocultar_Tela(Me, 300, callback_final:=Sub() Tela_Pai.B_Buscar.Focus())
    End Sub

#End Region

End Class
