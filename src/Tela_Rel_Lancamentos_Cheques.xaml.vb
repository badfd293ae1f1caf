' Implements a dockable WPF screen for a cheque-entries report, with Classe_Lanc_Banc_Relatorio as
' the controller. The screen binds to the controller and uses it for the bank-account lookup.
' Printing shows a wait screen, then asks the controller to search the entries. If the search
' throws, the wait screen is hidden and a dialog opens. When the controller raises
' Pesquisa_Concluida, the wait screen is shown again with ShowResultsAsync as its callback.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes

Partial Public Class Tela_Rel_Lancamentos_Cheques

    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variáveis"

    ''' <summary>
    ''' WithEvents is required for the Handles clause on Pesquisa_Concluida further down to attach.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Lanc_Banc_Relatorio
    Private Tela_Espera As New Espera_Circular

#End Region

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Bindings in the XAML resolve against the controller's properties.
        DataContext = Controlador

    End Sub

#Region "Eventos"

    Private Sub Text_Conta_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Conta.Clicou_Lupa

        ' Opens the account search dialog, seeded with whatever is already typed in Text_Conta.
        Controlador.Detalhe_Conta.Selecionar(Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca",
                                             Text_Conta, Nothing, Text_Conta.Text, Nothing, Nothing, Nothing, "",
                                             Nothing, Nothing, New Thickness(10, 10, 10, 10))

    End Sub

    Private Sub Tela_Rel_Lancamentos_Cheques_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is assumed consumed; branches that don't use it reset Handled, so a plain P
        ' typed into a field still reaches it.
        e.Handled = True
        Dim Ctrl_Pressionado As Boolean = ((Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P
                If Ctrl_Pressionado Then
                    ' Checking IsEnabled keeps Ctrl+P from printing when the button itself
                    ' couldn't.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Rel_Lancamentos_Cheques_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static keeps the flag across calls, so focus is set only on the first Loaded even if the
        ' screen is re-attached.
        Static Jah_Foi_Executado As Boolean = False
        If Jah_Foi_Executado Then Exit Sub
        Jah_Foi_Executado = True

        Text_Conta.Focus()

    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Mensagem As String = ""
        Dim Controle_Foco As Object = Nothing

        Try

            ' The wait screen goes up before the search; both Catch blocks hide it again.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

            Controlador.Pesquisar_Lancamentos()

            Dim Msg_Log As String = "Imprimiu relatório - " & Cbo_Tipo_Rel.Text
            ' Logging runs only when Pesquisar_Lancamentos returns without throwing.
            Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Tela_Rel_Mov_Consultor, [Enum].Acao_INTERMEDIARIO.Impressao, Msg_Log)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Maps the missing field's name to its date control, which gets the error text and
            ' later the focus.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Dt_Inicial.Mensagem_Erro = ex.Message
                    Mensagem = ex.Message
                    Controle_Foco = Dt_Inicial
                Case "Data Final"
                    Dt_Final.Mensagem_Erro = ex.Message
                    Mensagem = ex.Message
                    Controle_Foco = Dt_Final
            End Select
            ' The dialog and the button re-enable run in the callback, after the wait screen is
            ' hidden.
            Ocultar_Tela(Tela_Espera, CallBack:=Sub()
                                                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Controle_Retorno:=CType(Controle_Foco, UIElement))
                                                    btnImprimir.IsEnabled = True
                                                End Sub)

        Catch ex As Exception
            Ocultar_Tela(Tela_Espera, CallBack:=Sub()
                                                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Controle_Retorno:=btnImprimir)
                                                    btnImprimir.IsEnabled = True
                                                End Sub)
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True
        ' On failure the wait screen is hidden first; Exibir_Tela is still called in both cases,
        ' passing ShowResultsAsync.
        If e.Exception IsNot Nothing Then
            Ocultar_Tela(Tela_Espera)
        End If

        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf ShowResultsAsync, Nothing, True, Nothing)

    End Sub

    Private Sub Dt_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dt_Final.Data_Selecionada_Changed
        ' Choosing a final date clears the start date's error and warning, but only when an error
        ' is set.
        If Not String.IsNullOrEmpty(Dt_Inicial.Mensagem_Erro) Then
            Dt_Inicial.Mensagem_Erro = ""
            Dt_Inicial.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

End Class
