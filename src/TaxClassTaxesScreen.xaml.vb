' Hosts the tax-class panels for ICMS, IPI and service IPI inside Slider_Impostos, greys out or
' re-enables them, and runs the simulator recalculation. Each panel is looked up in the slider on
' its first read and cached. The controller and parent screen are also resolved once and cached,
' and the controller comes from the parent screen, so it can only be read once the parent is
' found. Recalculation errors are shown in a dialog on the parent screen instead of being
' rethrown. The help popup is rebuilt only after the previous one has closed.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Classes
Imports JaltaRio_Funcoes

''' <summary>
''' Lógica interna para TaxClassTaxesScreen.xaml
''' </summary>
Partial Public Class TaxClassTaxesScreen

    Public Sub New()
        ' Essa chamada é necessária pelo designer. 
        InitializeComponent()
    End Sub

#Region "Propriedades"
    Private _UC_Imposto_ICMS As UC_Classes_Impostos_Imposto_ICMS
    ''' <summary>
    ''' Found in Slider_Impostos by type on the first read and cached after that. A Nothing result
    ''' is not cached, so the lookup runs again on the next read. The IPI and service IPI panels
    ''' below work the same way.
    ''' </summary>
    Public ReadOnly Property UC_Imposto_ICMS As UC_Classes_Impostos_Imposto_ICMS
        Get
            If _UC_Imposto_ICMS Is Nothing Then
                _UC_Imposto_ICMS = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_ICMS)()
            End If
            Return _UC_Imposto_ICMS
        End Get
    End Property

    Private _UC_Imposto_IPI As UC_Classes_Impostos_Imposto_IPI
    Public ReadOnly Property UC_Imposto_IPI As UC_Classes_Impostos_Imposto_IPI
        Get
            If _UC_Imposto_IPI Is Nothing Then
                _UC_Imposto_IPI = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_IPI)()
            End If
            Return _UC_Imposto_IPI
        End Get
    End Property

    Private _UC_Imposto_IPI_Servico As UC_Classes_Impostos_Imposto_IPI_Servico
    Public ReadOnly Property UC_Imposto_IPI_Servico As UC_Classes_Impostos_Imposto_IPI_Servico
        Get
            If _UC_Imposto_IPI_Servico Is Nothing Then
                _UC_Imposto_IPI_Servico = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_IPI_Servico)()
            End If
            Return _UC_Imposto_IPI_Servico
        End Get
    End Property

    Private _Controlador As S9_Classes.Classe_Classe_Imposto
    Public ReadOnly Property Controlador As S9_Classes.Classe_Classe_Imposto
        Get
            ' Read from Tela_Pai, so it needs the parent screen to be found first. Once it is set,
            ' it is never refreshed.
            If _Controlador Is Nothing Then _Controlador = Tela_Pai.Controlador
            Return _Controlador
        End Get
    End Property

    Private _Tela_Pai As Tela_Configurar_Classes_Impostos
    Public ReadOnly Property Tela_Pai As Tela_Configurar_Classes_Impostos
        Get
            ' Looked up through Arvore_Logica, starting from this control. A Nothing result is not
            ' stored, so the search runs again on the next read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Logica.Localiza_Logical_Parent(Of Tela_Configurar_Classes_Impostos)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property


    ''' <summary>
    ''' The two flags are handled separately. Exibir_Prod drives ICMS and IPI, and Exibir_Serv
    ''' drives the service IPI panel. Hiding shows the overlay, fades the panel to 0.65 opacity and
    ''' disables it, so it stays visible but cannot be edited. Showing fades the panel back to 1 and
    ''' enables it again.
    ''' </summary>
    Sub Mostra_Esconde_Abas_Produtos(Exibir_Prod As Boolean, Exibir_Serv As Boolean)
        'Abas de Produtos
        If Exibir_Prod = False Then
            'Esconder as abas de produto
            Me.UC_Imposto_ICMS.Tela_Desabilitada_ICMS.Exibir()
            Me.UC_Imposto_ICMS.Tela_em_Si.Animar_Opacidade(-1, 0.65)
            Me.UC_Imposto_ICMS.Tela_em_Si.IsEnabled = False
            Me.UC_Imposto_IPI.Tela_Desabilitada_IPI.Exibir()
            Me.UC_Imposto_IPI.Tela_Em_Si.Animar_Opacidade(-1, 0.65)
            Me.UC_Imposto_IPI.Tela_Em_Si.IsEnabled = False
        Else
            'Mostrar as abas de produto
            Me.UC_Imposto_ICMS.Tela_Desabilitada_ICMS.Ocultar(1, , Sub() Me.UC_Imposto_ICMS.Tela_Desabilitada_ICMS.Visibility = System.Windows.Visibility.Collapsed)
            Me.UC_Imposto_ICMS.Tela_em_Si.Animar_Opacidade(-1, 1)
            Me.UC_Imposto_ICMS.Tela_em_Si.IsEnabled = True
            Me.UC_Imposto_IPI.Tela_Desabilitada_IPI.Ocultar(1, , Sub() Me.UC_Imposto_IPI.Tela_Desabilitada_IPI.Visibility = System.Windows.Visibility.Collapsed)
            Me.UC_Imposto_IPI.Tela_Em_Si.Animar_Opacidade(-1, 1)
            Me.UC_Imposto_IPI.Tela_Em_Si.IsEnabled = True
        End If
        'Abas de Servico
        If Exibir_Serv = False Then
            'Esconder a aba de servico
            Me.UC_Imposto_IPI_Servico.Tela_Desabilitada_IPI.Exibir()
            Me.UC_Imposto_IPI_Servico.Tela_Em_Si.Animar_Opacidade(-1, 0.65)
            Me.UC_Imposto_IPI_Servico.Tela_Em_Si.IsEnabled = False
        Else
            'Exibir a aba de servico
            Me.UC_Imposto_IPI_Servico.Tela_Desabilitada_IPI.Ocultar(1, , Sub() Me.UC_Imposto_IPI_Servico.Tela_Desabilitada_IPI.Visibility = System.Windows.Visibility.Collapsed)
            Me.UC_Imposto_IPI_Servico.Tela_Em_Si.Animar_Opacidade(-1, 1)
            Me.UC_Imposto_IPI_Servico.Tela_Em_Si.IsEnabled = True
        End If
    End Sub

#End Region

    Private Sub Botao_Recalcular_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Botao_Recalcular.Click
        Try
            ' Any exception is caught below, and its message is shown in a micro-size modal over
            ' the parent screen.
            Me.Controlador.Controlador_Operacoes.Controlador_Simulador.Recalcular_Valores()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Micro,,,, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the last help popup so that repeated clicks do not open more popups.
    ''' </summary>
    Private A_Ajuda_Simulador As Ajuda_Simulador
    Private Sub B_Ajuda_Simulador_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Simulador.MouseUp
        ' A new popup is created only if none exists yet or the last one is closed. Clicks while
        ' it is open do nothing.
        If Me.A_Ajuda_Simulador Is Nothing OrElse Me.A_Ajuda_Simulador.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Me.A_Ajuda_Simulador = New Ajuda_Simulador()
            Me.A_Ajuda_Simulador.Mostrar(Me, Me.B_Ajuda_Simulador)
        End If
    End Sub

End Class
