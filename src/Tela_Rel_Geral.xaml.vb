' A dockable screen where the user picks a report type and a sort order, then hands both to the
' Classe_Cadastros_Geral_Relatorio controller to run the search. When the controller raises
' Pesquisa_Concluida, the screen passes the wait screen to Exibir_Tela with a callback that opens
' the report, using the controller's list, the company name and the branch logo. The report-type
' combo is built from the Tipo_Relatorios enumeration, with its last three entries renamed or
' removed by the product's custom-search settings. Without Corporate, six report types are refused
' with a dialog. Ctrl+P prints and Escape closes.
Imports System
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Validacoes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class Tela_Rel_Geral
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Propriedades"

    ''' <summary>
    ''' Declared WithEvents so Controlador_Pesquisa_Concluida can handle its completion event, which
    ''' carries the second half of the print flow.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Cadastros_Geral_Relatorio
    Public Query As String
    Private _Lista_Enumerador_Relatorio As JaltaRio_Funcoes.Lista_Combo
    Public ReadOnly Property Lista_Enumerador_Relatorio As JaltaRio_Funcoes.Lista_Combo
        Get
            ' The list is built once and cached, so the renames and removals below apply only on
            ' first access.
            If _Lista_Enumerador_Relatorio Is Nothing Then
                _Lista_Enumerador_Relatorio = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Enumerador.Relatorios.Tipo_Relatorios)(GetType(Enumerador.Relatorios.Tipo_Relatorios), Nothing)

                Dim localContador As Integer

                ' The last three entries are taken to be custom searches 1, 2 and 3, in that
                ' order. The count is re-read before each step, so a removal does not shift the
                ' offsets. For example, with 10 entries, search 1 is index 7 (9 - 2). If it is
                ' removed, 9 entries remain and search 2 is index 7 (8 - 1). Search 3 is always
                ' the last index.
                localContador = _Lista_Enumerador_Relatorio.Count - 1
                If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = True Then
                    _Lista_Enumerador_Relatorio(localContador - 2).Nome = Ambiente.Configuracao_Produto.PESQUISA_1
                Else
                    _Lista_Enumerador_Relatorio.RemoveAt(localContador - 2)
                End If
                localContador = _Lista_Enumerador_Relatorio.Count - 1
                If Ambiente.Configuracao_Produto.USAR_PESQUISA2 = True Then
                    _Lista_Enumerador_Relatorio(localContador - 1).Nome = Ambiente.Configuracao_Produto.PESQUISA_2
                Else
                    _Lista_Enumerador_Relatorio.RemoveAt(localContador - 1)
                End If
                localContador = _Lista_Enumerador_Relatorio.Count - 1
                If Ambiente.Configuracao_Produto.USAR_PESQUISA3 = True Then
                    _Lista_Enumerador_Relatorio(localContador).Nome = Ambiente.Configuracao_Produto.PESQUISA_3
                Else
                    _Lista_Enumerador_Relatorio.RemoveAt(localContador)
                End If
            End If

            Return _Lista_Enumerador_Relatorio
        End Get
    End Property

    ''' <summary>
    ''' This is the wait screen handed to Exibir_Tela on completion and hidden again when the search
    ''' throws.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Construtor"

    Public Sub New()
        InitializeComponent()
        ' Makes the screen its own binding source, so the XAML can bind to
        ' Lista_Enumerador_Relatorio.
        Me.DataContext = Me

    End Sub

#End Region

#Region "Metodos"

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Seleciona As String
        ' Nothing is printed while no report type is selected.
        If cboCadastro.SelectedItem Is Nothing Then Exit Sub
        ' The code is kept as a string because it is compared with the strings returned by
        ' Ler_Codigo below.
        Seleciona = CType(cboCadastro.SelectedItem, JaltaRio_Funcoes.Enum_Combo).Codigo.ToString()
        ' The nested checks jump to LABEL only when the code matches none of the six restricted
        ' types; a match falls through to the dialog and exits. Corporate installations skip the
        ' checks entirely.
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            If Seleciona = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorios.Consignado) = False Then
                If Seleciona = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorios.Parcelas_Vencidas) = False Then
                    If Seleciona = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorios.Parcelas) = False Then
                        If Seleciona = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorios.Nota_Fiscal) = False Then
                            If Seleciona = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorios.Vendas_em_Observacoes) = False Then
                                If Seleciona = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorios.Pre_Vendas) = False Then
                                    GoTo LABEL
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O Tipo '" & CType(cboCadastro.SelectedItem, JaltaRio_Funcoes.Enum_Combo).Nome & "' é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

LABEL:
        Dim Itens As String
        Itens = ""
        ' Only text equal to the Decrescente display name gives descending order; any other text,
        ' including an empty one, gives ascending.
        If cboOrdem.Text = Ex_Enumeradores.Ler_Nome(Enumerador.Relatorios.Tipo_Ordenacao.Decrescente) Then
            Itens = Ex_Enumeradores.Ler_Adicional(Enumerador.Relatorios.Tipo_Ordenacao.Decrescente)
        Else
            Itens = Ex_Enumeradores.Ler_Adicional(Enumerador.Relatorios.Tipo_Ordenacao.Crescente)
        End If
        Ex_Enumeradores.Ler_Adicional(Enumerador.Relatorios.Tipo_Ordenacao.Decrescente)

        Try
            ' Pesquisar only starts the search; the report is opened later, when the controller
            ' raises Pesquisa_Concluida. If it throws, the message is shown and the wait screen is
            ' hidden.
            Controlador.Pesquisar(Seleciona, Itens)
            Dim Log As String = "Imprimiu relatório"
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Classificacao, S9_Classe_Dados.Util.Log.Enum.Telas.Classificacao_Empresa, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimindo, Log)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub Tela_Rel_Geral_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled up front, and each branch that does not consume its key resets
        ' this so the key keeps routing.
        e.Handled = True

        ' True whenever Control is held, even if other modifiers are held too.
        Dim Console As Boolean = (((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control))

        Select Case e.Key
            Case Key.P
                If Console Then
                    ' The shortcut obeys the button's enabled state, so Ctrl+P cannot print when
                    ' the button cannot.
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

    Private Sub Tela_Rel_Geral_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A VB Static local in an instance method is kept per instance, so this setup runs only on
        ' the first Loaded, even if the event fires again.
        Static Shown As Boolean = False
        If Shown Then Exit Sub
        Shown = True

        ' The dock/undock control is hidden while the fiscal module is running.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        cboCadastro.Focus()

    End Sub

    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Pesquisa_Concluida
        Dim Logotipo As String = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                                Sub()
                                    ' Opening the report is queued on the dispatcher, so it runs
                                    ' after the current callback returns. The report title is read
                                    ' from the combo at that moment.
                                    Me.Dispatcher.BeginInvoke(Sub()
                                                                  Relatorio.Retorno_Foco = btnImprimir
                                                                  Controlador.Abrir_Relatorio(CType(cboCadastro.SelectedItem, JaltaRio_Funcoes.Enum_Combo).Nome, Controlador.Lista, Ambiente.Sistema.Nome_Empresa, Logotipo, True)
                                                              End Sub)
                                End Sub, Nothing, True, Nothing)

    End Sub

#End Region

End Class
