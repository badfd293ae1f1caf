Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente

Partial Public Class Tela_Enviar_NFSe
    Inherits UserControl
    Implements ITela_Filha_Movimento

#Region "Varíaveis e Propriedades"
    Private WithEvents _Espera_Pesquisa As Espera_Circular
#End Region

#Region "Eventos"
    Public Event Fechou_tela()
#End Region

#Region "Variáveis"
    Private _Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento
    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid
    Private WithEvents _Tela As UC_Movimento_Enviar_Email_NFe
    Private _Tela_Pai As ITela_Movimento

#Region "Controlador Movimento da Classe"
    Private WithEvents _Controlador As Classe_Movimento_NFSe
#End Region

#End Region

#Region "Propriedades"
    Public ReadOnly Property Grid_Em_Si As Grid Implements ITela_Filha_Movimento.Grid_Em_Si
        Get
            Return Me.Tela_Em_Si
        End Get
    End Property

    Public ReadOnly Property Grid_Raiz As Grid Implements ITela_Filha_Movimento.Grid_Raiz
        Get
            Return Me.Tela_Raiz
        End Get
    End Property

    Public ReadOnly Property Retorno_Foco As FrameworkElement Implements ITela_Filha_Movimento.Retorno_Foco
        Get
            Return Me.B_Voltar
        End Get
    End Property

    Public Property Tela_Pai As ITela_Movimento Implements ITela_Filha_Movimento.Tela_Pai
        Get
            Return Me._Tela_Pai
        End Get
        Set(value As ITela_Movimento)
            Me._Tela_Pai = value
        End Set
    End Property

    Public Property Controlador As Classe_Movimento_NFSe
        Get
            Return Me._Controlador
        End Get
        Set(value As Classe_Movimento_NFSe)
            Me._Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' True only when the constructor received Identificacao_Documento.NFse. Any other
    ''' identification gives False.
    ''' </summary>
    Public ReadOnly Property NFSe As Boolean
        Get
            Return Me._Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFse
        End Get
    End Property

#End Region

    Public Sub New(ByVal Container_Raiz As Grid, ByVal Container_Desabilitar As Grid, Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._Identificacao_Documento = Identificacao_Documento
        Me._Container_Raiz = Container_Raiz
        Me._Container_Desabilitar = Container_Desabilitar

        ' Pega a referencia da Tela Pai
        Me.Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of MovementScreenBase)(Me, Nothing)

        ' Liga o Datacontext com o Controlador
        Me.DataContext = Me.Controlador

    End Sub

    ''' <summary>
    ''' Overridable so a derived screen can supply its own IClasse_Danfe implementation.
    ''' </summary>
    Protected Overridable Function Instanciar_Danfe() As IClasse_Danfe
        Return New Classe_Danfe
    End Function

    ''' <summary>
    ''' Escape goes through the same path as the Voltar button. Handled keeps the key from
    ''' reaching parent handlers.
    ''' </summary>
    Private Sub Tela_Enviar_NFe_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Input.Key.Escape Then
            ' Aciona o click do botao voltar
            Me.B_Voltar_Click(sender, e)
            e.Handled = True
            Return
        End If
    End Sub

    Private Sub Tela_Enviar_NFSe_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' DataContext is set again on Loaded so that a Controlador assigned after construction
        ' is picked up once the control is shown.
        If Me.Controlador Is Nothing Then Me.Controlador = New Classe_Movimento_NFSe
        Me.DataContext = Me.Controlador
        Lista_Erros.ItemsSource = Me.Controlador.Lista_Erros

        ' Foca
        Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Makes the movement's RPS and sends it to the city; the city's answer (or refusal) is listed. The movement screen
    ''' starts it once the screen is shown (its NFS-e data saved); the batch sending only shows its results here.
    ''' </summary>
    Public Sub Enviar_NFSe_Movimento(Ordem As Integer)
        Titulo.Text = "Enviar NFS-e"
        Controlador.Enviar_NFSe_Movimento(Ordem)
        If Controlador.Lista_Erros.Count > 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", String.Join(Environment.NewLine, Controlador.Lista_Erros), Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Fechou_tela is raised only from the completion callback of Ocultar_Tela, so listeners
    ''' run after the hide has finished.
    ''' </summary>
    Public Sub B_Voltar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Voltar.Click
        ' Fecha desta tela
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                      Sub()
                                          RaiseEvent Fechou_tela()
                                      End Sub, False, Nothing)
    End Sub

    ''' <summary>
    ''' Printing from code and from the button share one handler, so both always behave the
    ''' same.
    ''' </summary>
    Public Sub Imprimir_Danfe()
        ' Aciona o clique direto no botão de imprimir
        Me.B_Danfe_Click()
    End Sub

    ''' <summary>Opens the sent note's authorised NFS-e at the city's portal.</summary>
    Private Sub B_Danfe_Click() Handles B_Danfe.Click
        Try
            If Controlador Is Nothing OrElse Controlador.Item_Selecionado Is Nothing Then Throw New InvalidOperationException("Selecione uma NFS-e.")
            Controlador.Gerar_Danfe(Controlador.Item_Selecionado.Ordem_Movimento, "")
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Danfe, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    ''' <summary>Opens the e-mail of the sent note's NFS-e.</summary>
    Public Sub B_Email_Click() Handles B_Email.Click
        If Controlador Is Nothing OrElse Controlador.Item_Selecionado Is Nothing Then Exit Sub
        Modulo_Animacoes.Exibir_Tela(New UC_Movimento_Enviar_Email_NFSe(_Container_Raiz, Tela_Em_Si, Controlador), Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the control to the right of the current one, or B_Voltar when there is none, so
    ''' it never returns Nothing.
    ''' </summary>
    Public Function Predict_Focus() As DependencyObject Implements ITela_Filha_Movimento.Predict_Focus
        ' Variavel de retorno
        Dim Controle_Retorno As Control

        ' Proximo controle apos o atual            
        Controle_Retorno = Me.PredictFocus(Input.FocusNavigationDirection.Right)

        ' Caso não encontre nenhum Controle, utiliza o botão Voltar
        If Controle_Retorno Is Nothing Then Return Me.B_Voltar

        Return Controle_Retorno
    End Function


End Class
