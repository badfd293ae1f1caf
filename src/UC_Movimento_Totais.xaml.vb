' Shows the movement totals panel for a parent screen, titled for entry or exit by the parent's
' controller. That controller also supplies the values compared in Exibir_Base_Retencoes and the
' permission check that gates toggling the cost balloon. Escape and the header's close both lead
' to Fechar_tela, which hides the panel and then has the parent move focus onward. The constructor
' reads the controller at once, so it must already be set.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports System.Windows.Media.Animation
Imports S9_Funcoes.Animacoes
Imports JaltaRioControls
Public Class UC_Movimento_Totais


    ''' <summary>
    ''' Mirrors the cost balloon's visibility so Alt+C can flip it; only Mostra_Esconde_Lucro
    ''' changes it.
    ''' </summary>
    Private _Visibilidade_Lucro As Boolean = False

    Public ReadOnly Property Tela_Pai As ITela_Movimento


    Public ReadOnly Property Exibir_Base_Retencoes As Boolean
        Get
            ' True only when the summed pre-discount service total strictly exceeds the minimum;
            ' 100 against a minimum of 100 gives False.
            Return Tela_Pai.Controlador_Movimento.Linha.Preco_Total_Serv_Sem_Desconto_Somado > Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Serv_PIS_COFINS_CSLL_Valor_Minimo
        End Get
    End Property

    Public Sub New(ByRef Tela_Pai As ITela_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me._Tela_Pai = Tela_Pai

        If Me._Tela_Pai.Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Entrada_ Then
            Titulo.Text = "Totais da Entrada"
        Else
            Titulo.Text = "Totais da Saída"
        End If

        ' Starts with the cost balloon collapsed and the flag False.
        Call Mostra_Esconde_Lucro(False)

    End Sub

    Private Sub UC_Movimento_Totais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Dim F_Alt As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim F_Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey, so Key holds
        ' the key the Alt branch matches.
        Dim Key As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        If (Not F_Control And Not F_Alt) Then
            Select Case e.Key
                Case Key.Escape
                    Call Fechar_tela()
                Case Else
                    e.Handled = False
            End Select
        ElseIf F_Alt And Not F_Control Then
            Select Case Key
                Case Key.C
                    ' Acts only when the controller is the exit-screen type and its permission
                    ' check passes; the check receives a message naming the current user's
                    ' nickname.
                    If TypeOf Tela_Pai.Controlador_Movimento Is Classe_Movimento_Saida_Tela_Saida Then
                        If CType(Tela_Pai.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Permissoes_Movimento.VENDAS_VER_CUSTO_EM_TOTAIS("O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para visualizar o custo.") Then
                            Call Mostra_Esconde_Lucro(Not _Visibilidade_Lucro)
                        End If
                    End If
                Case Else
                    e.Handled = False
            End Select
        Else
            e.Handled = False
        End If

        ' Focus returns to B_Voltar after every key press, handled or not.
        B_Voltar.Focus()

    End Sub

    Private Sub Mostra_Esconde_Lucro(L As Boolean)

        Call JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Balao_Custo_Produtos, L, Visibility.Collapsed, Nothing)
        Me._Visibilidade_Lucro = L

    End Sub

    Private Sub UC_Movimento_Totais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Grid_Foco.Focus()
    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Cancels the header's own close so the animated close below runs instead.
        e.Cancelar = True
        Call Fechar_tela()
    End Sub

    Private Sub Fechar_tela()

        ' The callback given here moves the parent screen's focus to its next element.
        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me._Tela_Pai.Mover_Foco_Proximo(), False, Nothing)

    End Sub

End Class
