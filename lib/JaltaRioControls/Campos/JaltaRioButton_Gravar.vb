Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Threading

''' <summary>
''' Botão Gravar das telas. Gravar (clique ou atalho) pede à tela que valide e grave (Valida_Gravacao);
''' se ela grava sem erro, o botão mostra por um instante que gravou e então avisa Gravado_Oculto; se
''' falha, o foco vai ao campo que a tela indicou (Objeto_Foco) ou, quando a exceção de campo escapa
''' da tela, ao campo que Mensagens_Validacoes liga ao nome dele, com a mensagem no campo.
''' </summary>
Public Class JaltaRioButton_Gravar
    Inherits JaltaRioButton

    Private WithEvents _Relogio As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1.5)}

    Public Sub New()
        SetValue(Mensagens_ValidacoesProperty, New ObservableCollection(Of Mensagens_Validacao))
    End Sub

    Public Shared ReadOnly Valida_Gravacao_Roteado As RoutedEvent = EventManager.RegisterRoutedEvent("Valida_Gravacao", RoutingStrategy.Direct, GetType(RoutedEventHandler), GetType(JaltaRioButton_Gravar))
    Public Shared ReadOnly Gravado_OcultoEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Gravado_Oculto", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioButton_Gravar))

    ''' <summary>A tela valida e grava o registro; marca e.Ocorreu_Erro quando não gravou.</summary>
    Public Event Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs)

    ''' <summary>O aviso de gravado sumiu (a gravação terminou).</summary>
    Public Custom Event Gravado_Oculto As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Gravado_OcultoEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Gravado_OcultoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Shared ReadOnly Mensagens_ValidacoesProperty As DependencyProperty = DependencyProperty.Register("Mensagens_Validacoes", GetType(ObservableCollection(Of Mensagens_Validacao)), GetType(JaltaRioButton_Gravar))
    Public Shared ReadOnly GravadoProperty As DependencyProperty = DependencyProperty.Register("Gravado", GetType(Boolean), GetType(JaltaRioButton_Gravar), New PropertyMetadata(False))

    ''' <summary>Campos da tela ligados aos nomes que as mensagens de validação usam.</summary>
    Public ReadOnly Property Mensagens_Validacoes As ObservableCollection(Of Mensagens_Validacao)
        Get
            Return CType(GetValue(Mensagens_ValidacoesProperty), ObservableCollection(Of Mensagens_Validacao))
        End Get
    End Property

    ''' <summary>Verdadeiro enquanto o botão mostra que gravou (o estilo o exibe).</summary>
    Public Property Gravado As Boolean
        Get
            Return CBool(GetValue(GravadoProperty))
        End Get
        Set(value As Boolean)
            SetValue(GravadoProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnClick()
        MyBase.OnClick()
        ' Telas que gravam pelo próprio Click (sem Valida_Gravacao) não ganham o aviso de gravado.
        If Valida_GravacaoEvent IsNot Nothing Then Gravar()
    End Sub

    ''' <summary>Valida e grava pela tela; com Animar, mostra que gravou antes de avisar Gravado_Oculto.</summary>
    Public Sub Gravar(Optional Animar As Boolean = True)
        If Not IsEnabled Then Return
        Dim Args As New Valida_GravacaoEventArgs(Valida_Gravacao_Roteado, Me)
        Try
            RaiseEvent Valida_Gravacao(Me, Args)
        Catch ex As Exception When Marcar_Campo(ex, Args)
        End Try
        If Args.Ocorreu_Erro OrElse Args.Cancelar Then
            Focar(Args.Objeto_Foco)
            Return
        End If
        Focar(Args.Objeto_Foco)
        If Animar AndAlso Not Args.Cancelar_Animacoes Then
            Mostrar_Gravado()
        Else
            Ocultar_Gravado()
        End If
    End Sub

    ''' <summary>
    ''' Uma exceção de campo (com Nome_Campo) que a tela não tratou: põe a mensagem no campo que
    ''' Mensagens_Validacoes liga a esse nome e marca a gravação como falha.
    ''' </summary>
    Private Function Marcar_Campo(ex As Exception, Args As Valida_GravacaoEventArgs) As Boolean
        Dim Propriedade = ex.GetType().GetProperty("Nome_Campo")
        If Propriedade Is Nothing Then Return False
        Dim Nome As String = CStr(Propriedade.GetValue(ex, Nothing))
        Dim Ligacao As Mensagens_Validacao = Mensagens_Validacoes.FirstOrDefault(Function(m) String.Equals(m.Campo, Nome, StringComparison.OrdinalIgnoreCase))
        If Ligacao Is Nothing Then Return False
        Dim Campo As Object = FindName(Ligacao.Campo_Lock)
        If Campo Is Nothing Then Return False
        If TypeOf Campo Is ICampoMensagemErro Then CType(Campo, ICampoMensagemErro).Mensagem_Erro = ex.Message
        Args.Ocorreu_Erro = True
        Args.Objeto_Foco = Campo
        Return True
    End Function

    Private Shared Sub Focar(Objeto As Object)
        Dim Elemento As UIElement = TryCast(Objeto, UIElement)
        If Elemento IsNot Nothing Then Elemento.Focus()
    End Sub

    ''' <summary>
    ''' Confere o objeto antes de gravar: um objeto com erros de validação (IDataErrorInfo ou
    ''' INotifyDataErrorInfo) não pode ser gravado.
    ''' </summary>
    Public Function Validar_Gravacao(Objeto As Object) As Boolean
        If Objeto Is Nothing Then Return False
        Dim Erros As INotifyDataErrorInfo = TryCast(Objeto, INotifyDataErrorInfo)
        If Erros IsNot Nothing AndAlso Erros.HasErrors Then Return False
        Dim Erro As IDataErrorInfo = TryCast(Objeto, IDataErrorInfo)
        If Erro IsNot Nothing AndAlso Not String.IsNullOrEmpty(Erro.Error) Then Return False
        Return True
    End Function

    ''' <summary>Mostra que gravou; o aviso some sozinho depois de um instante.</summary>
    Public Sub Mostrar_Gravado()
        Gravado = True
        _Relogio.Stop()
        _Relogio.Start()
    End Sub

    ''' <summary>Tira o aviso de gravado e avisa Gravado_Oculto.</summary>
    Public Sub Ocultar_Gravado()
        _Relogio.Stop()
        Gravado = False
        Me.RaiseEvent(New RoutedEventArgs(Gravado_OcultoEvent, Me))
    End Sub

    Private Sub _Relogio_Tick(sender As Object, e As EventArgs) Handles _Relogio.Tick
        Ocultar_Gravado()
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly GerenciarErroProperty As DependencyProperty = DependencyProperty.Register("GerenciarErro", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property GerenciarErro As Boolean
        Get
            Return CType(GetValue(GerenciarErroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(GerenciarErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirSubMenuProperty As DependencyProperty = DependencyProperty.Register("ExibirSubMenu", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property ExibirSubMenu As Boolean
        Get
            Return CType(GetValue(ExibirSubMenuProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirSubMenuProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NormalBorderThicknessProperty As DependencyProperty = DependencyProperty.Register("NormalBorderThickness", GetType(Integer), GetType(JaltaRioButton_Gravar))
    Public Property NormalBorderThickness As Integer
        Get
            Return CType(GetValue(NormalBorderThicknessProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(NormalBorderThicknessProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoBasicoAvancadoProperty As DependencyProperty = DependencyProperty.Register("TipoBasicoAvancado", GetType(String), GetType(JaltaRioButton_Gravar))
    Public Property TipoBasicoAvancado As String
        Get
            Return CType(GetValue(TipoBasicoAvancadoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoBasicoAvancadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AncoraProperty As DependencyProperty = DependencyProperty.Register("Ancora", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property Ancora As Boolean
        Get
            Return CType(GetValue(AncoraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AncoraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Index_Cancela_DirtyProperty As DependencyProperty = DependencyProperty.Register("Index_Cancela_Dirty", GetType(Integer), GetType(JaltaRioButton_Gravar))
    Public Property Index_Cancela_Dirty As Integer
        Get
            Return CType(GetValue(Index_Cancela_DirtyProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Index_Cancela_DirtyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ConfereCamposProperty As DependencyProperty = DependencyProperty.Register("ConfereCampos", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property ConfereCampos As Boolean
        Get
            Return CType(GetValue(ConfereCamposProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ConfereCamposProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_CondicoesProperty As DependencyProperty = DependencyProperty.Register("Validacao_Condicoes", GetType(Object), GetType(JaltaRioButton_Gravar))
    Public Property Validacao_Condicoes As Object
        Get
            Return GetValue(Validacao_CondicoesProperty)
        End Get
        Set(value As Object)
            SetValue(Validacao_CondicoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EnabledProperty As DependencyProperty = DependencyProperty.Register("Enabled", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property Enabled As Boolean
        Get
            Return CType(GetValue(EnabledProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EnabledProperty, value)
        End Set
    End Property
    #End Region

End Class
