' Shows a small dialog that asks for a row or column position for inserting, duplicating or
' removing on a print layout grid, and defines three one-way WPF value converters. The constructor
' picks the mode from the title text, resets the shared options on the controller and shows only
' the fields that mode needs. The OK handler checks those options against the controller's grid
' size. When they pass, it hides the dialog and raises Concluiu so the parent can apply the
' change.
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Excecao
Imports S9_Classe_Dados
Imports S9_Email
Imports System.Windows
Imports System.Windows.Threading
Imports System.Globalization
Imports System.Globalization.CultureInfo
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.ComponentModel



Public Class LineEditScreen
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Carries whether "before" was chosen. In modes that hide the radio buttons it is True,
    ''' because the constructor checks Radio_Antes.
    ''' </summary>
    Public Event Concluiu(ByVal Antes As Boolean)
    Public Event Fechou_Tela()
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Private _Controlador As Classe_Layout_Impressao
    Public Tela_Pai As PrintLayoutScreen
    Private _Mostra_Qtde As Boolean

    Public Property Mostra_Qtde() As Boolean
        Get
            Return _Mostra_Qtde
        End Get
        Set(ByVal value As Boolean)
            _Mostra_Qtde = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Mostra_Qtde"))
        End Set
    End Property


    Public Sub New(ByVal Controlador As Classe_Layout_Impressao, ByVal Titulo As String)

        'Instancia o objeto referente à objetos 
        Me.InitializeComponent()

        _Controlador = Controlador

        Me.DataContext = Controlador
        ' Zero marks the position as not filled in, and Botao_Ok_Click rejects it, so a value left
        ' on the shared options object is never reused.
        _Controlador.Opcoes.Linha_Alteracao = 0
        Me.Titulo.Text = Titulo

        ' Matching is exact on the title text. Botao_Ok_Click and the Loaded handler match on the
        ' same strings, so callers must pass one of these five titles.
        Select Case Titulo
            Case "Inserir Linha"
                Me.Descricao.Text = "Posição em que a linha será inserida:"
                Me.Grid_Radio_Buttons.Visibility = Windows.Visibility.Visible
                Me.TextBlock_Linha.Text = "Linha"

            Case "Duplicar Linha"
                Me.Grid_Radio_Buttons.Visibility = Windows.Visibility.Collapsed
                Me.Descricao.Text = "Posição da linha que será duplicada:"
                Me.TextBlock_Linha.Text = "Linha"

            Case "Remover Linha"
                Me.Grid_Radio_Buttons.Visibility = Windows.Visibility.Collapsed
                Me.TextBlock_Qtde.Visibility = Windows.Visibility.Visible

                Me.Qtde_Linhas.Visibility = Windows.Visibility.Visible

                ' Defaults the quantity to one, so removing a single line passes validation unless
                ' the user clears the field.
                _Controlador.Opcoes.Qtde_Linhas_Alteracao = 1

                Me.Descricao.Text = "Posição da primeira linha que será removida:"
                Me.TextBlock_Linha.Text = "Linha"

            Case "Inserir Coluna"
                Me.Descricao.Text = "Posição em que a coluna será inserida:"
                Me.TextBlock_Linha.Text = "Coluna"
                Me.Grid_Radio_Buttons.Visibility = Windows.Visibility.Visible

            Case "Remover Coluna"
                Me.Grid_Radio_Buttons.Visibility = Windows.Visibility.Collapsed
                Me.Descricao.Text = "Posição da coluna que será removida:"
                Me.TextBlock_Linha.Text = "Coluna"

        End Select

        Me.Radio_Antes.IsChecked = True
        Me.Radio_Depois.IsChecked = False

    End Sub

    Private Sub Botao_Ok_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Ok.Click

        Dim Texto_Titulo As String = Me.TextBlock_Linha.Text

        ' Checks run in order and only the first failure is shown: a missing position, then a
        ' missing quantity (remove-line mode only), then a position beyond the grid.
        If _Controlador.Opcoes.Linha_Alteracao = 0 Then

            Dim Mensagem_Erro As String = "O campo '" & Texto_Titulo & "' deve ser preenchido."

            Me.Numero_Linha.Mensagem_Erro = Mensagem_Erro

            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Grid_Altera, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Numero_Linha, Nothing, "", TextAlignment.Center, False, True, False)

        ElseIf Titulo.Text = "Remover Linha" AndAlso _Controlador.Opcoes.Qtde_Linhas_Alteracao = 0 Then
            Dim Mensagem_Erro As String = "O campo 'Quantidade' deve ser preenchido."

            Me.Qtde_Linhas.Mensagem_Erro = Mensagem_Erro

            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Grid_Altera, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Qtde_Linhas, Nothing, "", TextAlignment.Center, False, True, False)

        ElseIf _Controlador.Opcoes.Linha_Alteracao > If(Texto_Titulo = "Linha", _Controlador.Linha.Altura_Grid, _Controlador.Linha.Largura_Grid) Then
            Dim Mensagem_Erro As String = ""

            If Texto_Titulo = "Linha" Then
                Mensagem_Erro = "O campo 'Linha' não pode ser maior que a altura total da grade (" & _Controlador.Linha.Altura_Grid & ")."

            Else
                Mensagem_Erro = "O campo 'Coluna' não pode ser maior que a largura da grade (" & _Controlador.Linha.Largura_Grid & ")."
            End If

            Me.Numero_Linha.Mensagem_Erro = Mensagem_Erro

            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Grid_Altera, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Numero_Linha, Nothing, "", TextAlignment.Center, False, True, False)

        Else
            ' Hiding comes before raising Concluiu, and Fechou_Tela is not raised on this path.
            Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

            RaiseEvent Concluiu(Me.Radio_Antes.IsChecked)

        End If

    End Sub

    ''' <summary>
    ''' Each radio handler clears the other, so at most one of "before" and "after" is checked.
    ''' </summary>
    Private Sub Radio_Antes_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Antes.Checked
        Me.Radio_Depois.IsChecked = False
    End Sub

    Private Sub Radio_Depois_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Depois.Checked
        Me.Radio_Antes.IsChecked = False
    End Sub

    ''' <summary>
    ''' Only Escape is consumed; any other key gets Handled reset to False so it keeps routing.
    ''' Escape hides the dialog without raising Fechou_Tela or Concluiu.
    ''' </summary>
    Private Sub Tela_Altera_Linha_GotMouseCapture(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key

            Case Key.Escape
                Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancelling the control's own close lets the dialog be hidden through Ocultar_Tela, like
        ' the other exit paths. Fechou_Tela then tells the parent the user left without
        ' confirming.
        e.Cancelar = True

        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

        RaiseEvent Fechou_Tela()

    End Sub

    Private Sub Tela_Altera_Linha_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Insert modes start on the before/after choice, and the other modes go straight to the
        ' position field.
        Select Case Titulo.Text
            Case "Inserir Linha", "Inserir Coluna"
                Me.Radio_Antes.Focus()
            Case Else
                Me.Numero_Linha.Focus()
        End Select

    End Sub

End Class

''' <summary>
''' Maps a border code to a dash pattern string. "R" gives "4 2", "T" gives "4 2 2 4", null gives an
''' empty string and any other value gives "1 0 1 0". The comparison uses ToString, so any object
''' whose text is "R" matches.
''' </summary>
Public Class Converter_Bordas_DashArray
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return ""
        End If

        If value.ToString() = "R" Then
            Return "4 2"
        End If

        If value.ToString() = "T" Then
            Return "4 2 2 4"
        End If

        Return "1 0 1 0"
    End Function

    ''' <summary>
    ''' Conversion is one way only; the ConvertBack method here and in the other two converters
    ''' returns Nothing.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

''' <summary>
''' Uses the same codes as the dash converter, so a border's colour and pattern stay paired: "R" is
''' fuchsia, "T" is brown, and null or anything else is black. A new brush is created on every call.
''' </summary>
Public Class Converter_Bordas_Brush
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return New SolidColorBrush(Colors.Black)
        End If

        If value.ToString() = "R" Then
            Return New SolidColorBrush(Colors.Fuchsia)
        End If

        If value.ToString() = "T" Then
            Return New SolidColorBrush(Colors.Brown)
        End If

        Return New SolidColorBrush(Colors.Black)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

''' <summary>
''' Turns a boxed Integer into a RotateTransform of that many degrees, so the Integer 45 yields 45
''' degrees. The type check is exact, so a Double such as 45.0, a string or null yields a zero-angle
''' transform instead.
''' </summary>
Public Class Converter_Angulo
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Rotacao As RotateTransform

        If value Is Nothing OrElse value.GetType() IsNot GetType(Integer) Then
            Rotacao = New RotateTransform()
            Rotacao.Angle = 0
            Return Rotacao
        End If

        Rotacao = New RotateTransform()
        Rotacao.Angle = CDbl(value)
        Return Rotacao
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
