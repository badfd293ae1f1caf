''' <summary>Campo de hora do dia (hh:mm): lê o que se digita e guarda a hora em Hora_Do_Dia.</summary>
Public Class JaltaRioTimePicker
    Inherits JaltaRioTextBox

    Private _Atualizando As Boolean

    Public Sub New()
        MaxLength = 5
    End Sub

    Public Shared ReadOnly Hora_Do_DiaProperty As DependencyProperty = DependencyProperty.Register("Hora_Do_Dia", GetType(TimeSpan?), GetType(JaltaRioTimePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Hora_Mudou))

    ''' <summary>Hora do campo (Nothing quando em branco).</summary>
    Public Property Hora_Do_Dia As TimeSpan?
        Get
            Return CType(GetValue(Hora_Do_DiaProperty), TimeSpan?)
        End Get
        Set(value As TimeSpan?)
            SetValue(Hora_Do_DiaProperty, value)
        End Set
    End Property

    Private Shared Sub Hora_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTimePicker = CType(d, JaltaRioTimePicker)
        If Campo._Atualizando Then Return
        Dim Hora As TimeSpan? = CType(e.NewValue, TimeSpan?)
        Campo.Text = If(Hora.HasValue, Hora.Value.ToString("hh\:mm"), "")
    End Sub

    Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
        If Not String.IsNullOrEmpty(e.Text) AndAlso Not e.Text.All(Function(c) Char.IsDigit(c) OrElse c = ":"c) Then
            e.Handled = True
            Return
        End If
        MyBase.OnPreviewTextInput(e)
    End Sub

    Public Overrides Sub Sair_Do_Campo()
        MyBase.Sair_Do_Campo()
        Atualiza_Hora()
    End Sub

    ''' <summary>Lê a hora digitada no campo e a grava em Hora_Do_Dia; texto inválido mostra a mensagem.</summary>
    Public Sub Atualiza_Hora()
        Dim Hora As TimeSpan? = Regras_Data.Converter_Hora(Text)
        If Not Hora.HasValue AndAlso Not String.IsNullOrWhiteSpace(Text) Then
            Mensagem_Erro = "Hora inválida."
            Return
        End If
        _Atualizando = True
        Try
            Hora_Do_Dia = Hora
        Finally
            _Atualizando = False
        End Try
        Text = If(Hora.HasValue, Hora.Value.ToString("hh\:mm"), "")
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
