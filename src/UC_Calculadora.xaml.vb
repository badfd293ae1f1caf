' Runs a four-function calculator screen. Digit, point, sign and backspace input edits the current
' operand through Calculadora_Digitacao. Each operator or = folds that operand into the left one
' with Faz_A_Conta. The fields hold the shared state: _Valor_Anterior is the left operand,
' _Valor_Atual is the operand being typed or the last result, and _Operacao_Atual is the pending
' operator, applied only when the next operator or = arrives. Every operand and result is appended
' to the _Fita tape shown in Lista_Historico. Once _Overflow is set, most input only beeps until
' clear resets it; F2 and F5 report back to the host through the two events.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class UC_Calculadora : Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Passed to the help system when F1 is pressed, so help opens for this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Calculadora

    ''' <summary>
    ''' Raised on F2 with _Valor_Na_Tela, the value last formatted on the display.
    ''' </summary>
    Public Event Retorna_Valor(Valor As Double)
    Public Event Cancela_Calculadora()

    Dim _Total As Double
    ''' <summary>
    ''' Left operand of the pending operation; also receives the result after =, so a following
    ''' operator continues from it.
    ''' </summary>
    Private _Valor_Anterior As Double
    ''' <summary>
    ''' Operand being typed, or the result of the last operation; this is what Atualiza_Tela
    ''' formats.
    ''' </summary>
    Private _Valor_Atual As Double
    ''' <summary>The digits typed of _Valor_Atual since an operator (Calculadora_Digitacao); empty when the value was given otherwise.</summary>
    Private _Texto_Digitado As String = ""
    ''' <summary>
    ''' True while the current number already holds a separator, so a second point beeps instead of
    ''' being added.
    ''' </summary>
    Private _Ponto_Digitado As Boolean
    ''' <summary>Set by =: the next digit or point starts a new number instead of going on from the result.</summary>
    Private _Novo_Numero As Boolean
    ''' <summary>
    ''' Pending operator; Nada means nothing is waiting, which makes Faz_A_Conta and = do nothing.
    ''' </summary>
    Private _Operacao_Atual As Operacoes
    ''' <summary>
    ''' Decimal places on the display; Atualiza_Tela formats only for 2 and 4, and the stored value
    ''' is never rounded by it.
    ''' </summary>
    Private _Qtde_Casas As Integer = 2
    Private _Proximo_Tem_Ponto As Boolean
    ''' <summary>
    ''' Once true, digits, point, backspace, operators and = only beep and the display reads
    ''' "Overflow"; only B_Limpar_Click clears it.
    ''' </summary>
    Private _Overflow As Boolean

    ''' <summary>
    ''' Tracks which storyboard the results toggle plays next.
    ''' </summary>
    Private _Resultado_Aberto As Boolean = False
    ''' <summary>
    ''' Set only when a number is actually formatted, so after an overflow F2 still returns the last
    ''' number shown.
    ''' </summary>
    Private _Valor_Na_Tela As Double

    ''' <summary>
    ''' Every entry added to the history list; it is never trimmed, and clear only appends a
    ''' separator.
    ''' </summary>
    Private _Fita As New List(Of Conteudo_Fita)

#Region "Botões"
    Private Sub B_0_Click(sender As Object, e As RoutedEventArgs) Handles B_0.Click
        Numero_Digitado(0)
    End Sub

    Private Sub B_1_Click(sender As Object, e As RoutedEventArgs) Handles B_1.Click
        Numero_Digitado(1)
    End Sub

    Private Sub B_2_Click(sender As Object, e As RoutedEventArgs) Handles B_2.Click
        Numero_Digitado(2)
    End Sub

    Private Sub B_3_Click(sender As Object, e As RoutedEventArgs) Handles B_3.Click
        Numero_Digitado(3)
    End Sub

    Private Sub B_4_Click(sender As Object, e As RoutedEventArgs) Handles B_4.Click
        Numero_Digitado(4)
    End Sub

    Private Sub B_5_Click(sender As Object, e As RoutedEventArgs) Handles B_5.Click
        Numero_Digitado(5)
    End Sub

    Private Sub B_6_Click(sender As Object, e As RoutedEventArgs) Handles B_6.Click
        Numero_Digitado(6)
    End Sub

    Private Sub B_7_Click(sender As Object, e As RoutedEventArgs) Handles B_7.Click
        Numero_Digitado(7)
    End Sub

    Private Sub B_8_Click(sender As Object, e As RoutedEventArgs) Handles B_8.Click
        Numero_Digitado(8)
    End Sub

    Private Sub B_9_Click(sender As Object, e As RoutedEventArgs) Handles B_9.Click
        Numero_Digitado(9)
    End Sub
#End Region

    Private Sub B_BackSpace_Click(sender As Object, e As RoutedEventArgs) Handles B_BackSpace.Click

        If _Overflow = True Then
            Beep()
            Exit Sub
        End If

        ' Works on the text typed (or the value's own), so -5 becomes "-" and then 0.
        Dim Teste As String = Calculadora_Digitacao.Texto_Atual(_Texto_Digitado, _Valor_Atual)
        ' Removes the last character of whatever text the current value has.
        If Teste <> "" Then Teste = Left(Teste, Len(Teste) - 1)

        If Teste = "" Or Teste = "-" Then
            _Valor_Atual = 0
            _Texto_Digitado = ""
            _Ponto_Digitado = False
        Else
            _Texto_Digitado = Teste
            _Valor_Atual = Calculadora_Digitacao.Valor(Teste)
            ' Recomputed from the remaining text, so deleting the separator lets a new point be
            ' typed: "1.5" becomes "1." and keeps the flag, then "1" clears it.
            _Ponto_Digitado = Teste.Contains(".")
        End If

        Atualiza_Tela()

    End Sub

    ''' <summary>
    ''' The value is rebuilt from the text typed, so typing 1, 2, 3 goes "1", "12", "123" and 1, point, 0, 5 goes
    ''' "1.05". The 14-character cap matches the 14-digit limit in Faz_A_Conta.
    ''' </summary>
    Private Sub Numero_Digitado(Numero As Integer)
        ' Runs first, so a digit typed right after = replaces the result instead of being appended
        ' to it.
        Inicia_Novo_Numero()
        Dim Strinzona As String = Calculadora_Digitacao.Texto_Atual(_Texto_Digitado, _Valor_Atual)

        ' Measured on the current text before the digit is added, so a number stops growing at 14
        ' characters.
        If (Len(Strinzona) = 14) Then
            Beep()
            Exit Sub
        End If

        If _Overflow = True Then
            Beep()
            Exit Sub
        End If

        Try
            _Texto_Digitado = Calculadora_Digitacao.Digito(_Texto_Digitado, _Valor_Atual, Numero)
            _Valor_Atual = Calculadora_Digitacao.Valor(_Texto_Digitado)
            _Proximo_Tem_Ponto = False

        Catch ex As Exception
            _Overflow = True
        End Try

        Atualiza_Tela()

    End Sub

    ''' <summary>After =, the next digit or point starts a new number: value, typed text and point flag are reset.</summary>
    Private Sub Inicia_Novo_Numero()
        If Not _Novo_Numero Then Exit Sub
        _Valor_Atual = 0
        _Texto_Digitado = ""
        _Ponto_Digitado = False
        _Novo_Numero = False
    End Sub

    Private Sub Atualiza_Tela()

        If _Overflow = True Then
            Resultado.Text = "Overflow"
            Exit Sub
        End If


        If _Qtde_Casas = 2 Then
            ' Format rounds only the displayed text; with 2 places, 1.005 typed into 4 places and
            ' then switched back shows two decimals while _Valor_Atual keeps all of them.
            Resultado.Text = Format(_Valor_Atual, "###,###,###,##0.00")
        End If

        If _Qtde_Casas = 4 Then
            Resultado.Text = Format(_Valor_Atual, "###,###,###,##0.0000")
        End If

        _Valor_Na_Tela = _Valor_Atual

        ' Font size shrinks as the formatted text grows: "1,234,567.89" has 12 characters, so it
        ' falls in the "> 10" branch and animates to size 32; up to 8 characters keeps 48.
        Dim TamGrade As Integer = 48
        If Len(Resultado.Text) > 18 Then
            TamGrade = 20
        ElseIf Len(Resultado.Text) > 16 Then
            TamGrade = 23
        ElseIf Len(Resultado.Text) > 14 Then
            TamGrade = 25
        ElseIf Len(Resultado.Text) > 12 Then
            TamGrade = 28
        ElseIf Len(Resultado.Text) > 10 Then
            TamGrade = 32
        ElseIf Len(Resultado.Text) > 8 Then
            TamGrade = 34
        End If

        ' Animating FontSize over 150 ms replaces any earlier animation on the same property, so
        ' fast typing ends at the latest size.
        Dim an As DoubleAnimation = New DoubleAnimation()
        an.[To] = CType(TamGrade, Double)
        an.Duration = System.TimeSpan.FromMilliseconds(150)
        Resultado.BeginAnimation(TextBlock.FontSizeProperty, an)

    End Sub

#Region "Atalhos de Teclado"

    Private Sub UC_Calculadora_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and set back to False at the end, so only keys this screen uses
        ' stop bubbling to the host.
        e.Handled = True

        If e.Key = Key.D0 Or e.Key = Key.NumPad0 Then
            B_0_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D1 Or e.Key = Key.NumPad1 Then
            B_1_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D2 Or e.Key = Key.NumPad2 Then
            B_2_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D3 Or e.Key = Key.NumPad3 Then
            B_3_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D4 Or e.Key = Key.NumPad4 Then
            B_4_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D5 Or e.Key = Key.NumPad5 Then
            B_5_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D6 Or e.Key = Key.NumPad6 Then
            B_6_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D7 Or e.Key = Key.NumPad7 Then
            B_7_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D8 Or e.Key = Key.NumPad8 Then
            B_8_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.D9 Or e.Key = Key.NumPad9 Then
            B_9_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Back Then
            B_BackSpace_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        ' The unshifted =/+ key on the main keyboard acts as equals; the numeric keypad + is the
        ' addition key below.
        If e.Key = Key.OemPlus Then
            B_Igual_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Escape Then
            B_Limpar_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Add Then
            B_Mais_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Subtract Then
            B_Menos_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Multiply Then
            B_Vezes_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Divide Then
            B_Dividido_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        If e.Key = Key.Decimal _
            Or e.Key = Key.OemPeriod _
            Or e.Key = Key.OemComma Then
            B_Ponto_Click(sender, New RoutedEventArgs())
            Exit Sub
        End If

        ' Hands the displayed value to the host without closing anything itself; the host decides
        ' what to do through Retorna_Valor.
        If e.Key = Key.F2 Then
            RaiseEvent Retorna_Valor(_Valor_Na_Tela)
            Exit Sub
        End If

        If e.Key = Key.F5 Then
            RaiseEvent Cancela_Calculadora()
            Exit Sub
        End If

        If e.Key = Key.F1 Then
            S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Exit Sub
        End If

        e.Handled = False

    End Sub

    Private Sub UC_Calculadora_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Enter and Escape are taken in the tunnelling preview event, which reaches this control
        ' before its children, so a focused child cannot consume them first.
        If e.Key = Key.Return Then
            e.Handled = True
            B_Igual_Click(sender, New RoutedEventArgs())
        End If
        If e.Key = Key.Escape Then
            e.Handled = True
            B_Limpar_Click(sender, New RoutedEventArgs())
        End If

    End Sub

#End Region

    Private Sub B_Mais_Click(sender As Object, e As RoutedEventArgs) Handles B_Mais.Click
        Operacao_Digitada(Operacoes.Mais)
    End Sub

    Private Sub B_Menos_Click(sender As Object, e As RoutedEventArgs) Handles B_Menos.Click
        Operacao_Digitada(Operacoes.Menos)
    End Sub

    Private Sub B_Dividido_Click(sender As Object, e As RoutedEventArgs) Handles B_Dividido.Click
        Operacao_Digitada(Operacoes.Dividido)
    End Sub

    Private Sub B_Vezes_Click(sender As Object, e As RoutedEventArgs) Handles B_Vezes.Click
        Operacao_Digitada(Operacoes.Vezes)
    End Sub

    Private Sub Operacao_Digitada(Tipo_Operacao As Operacoes)

        ' With no pending operator, Faz_A_Conta returns at once, so the first operator just makes
        ' the typed value the left operand.
        If _Overflow = True Then
            Beep()
            Exit Sub
        End If

        ' Completes any pending operation first. For example, 2 + 3 × shows 5 and then waits to
        ' multiply. An operator right after another only replaces it: the left operand is kept.
        If _Operacao_Atual <> Operacoes.Nada AndAlso _Texto_Digitado = "" AndAlso _Valor_Atual = 0 Then
            _Valor_Atual = _Valor_Anterior
        Else
            Faz_A_Conta()
        End If
        Atualiza_Tela()
        ' The value shown after the pending operation is written to the tape, then moved into
        ' _Valor_Anterior and the operand is cleared for the next number.
        Atualiza_Lista(_Valor_Atual)

        _Valor_Anterior = _Valor_Atual
        _Valor_Atual = 0
        _Texto_Digitado = ""
        _Ponto_Digitado = False
        _Proximo_Tem_Ponto = False

        _Operacao_Atual = Tipo_Operacao

    End Sub

    Private Sub B_Igual_Click(sender As Object, e As RoutedEventArgs) Handles B_Igual.Click

        If _Overflow = True Then
            Beep()
            Exit Sub
        End If

        ' = with no pending operator is ignored, so pressing it twice does not repeat the last
        ' operation.
        If _Operacao_Atual = Operacoes.Nada Then Exit Sub

        ' Tape order for 2 + 3 = is "2" (written by the operator), then "3" here, then "=5" after
        ' the calculation.
        Atualiza_Lista(_Valor_Atual)

        Faz_A_Conta()
        ' Clearing the typed text makes later backspace or point work on the result's own text.
        _Texto_Digitado = ""
        Atualiza_Tela()

        Atualiza_Lista("=" & _Valor_Atual)

        ' _Valor_Atual keeps the result, so the next operator continues from it; a digit starts a new number.
        _Valor_Anterior = _Valor_Atual
        _Novo_Numero = True

        _Operacao_Atual = Operacoes.Nada


    End Sub

    Private Sub Faz_A_Conta()

        ' Guards both = and operators: with nothing pending, _Valor_Atual is left as it is.
        If _Operacao_Atual = Operacoes.Nada Then Exit Sub

        If _Overflow = True Then
            Beep()
            Exit Sub
        End If

        Dim Temp As Double
        Try
            If _Operacao_Atual = Operacoes.Mais Then
                Temp = _Valor_Anterior + _Valor_Atual
            End If

            If _Operacao_Atual = Operacoes.Menos Then
                Temp = _Valor_Anterior - _Valor_Atual
            End If

            If _Operacao_Atual = Operacoes.Vezes Then
                Temp = _Valor_Anterior * _Valor_Atual
            End If

            If _Operacao_Atual = Operacoes.Dividido Then
                Temp = _Valor_Anterior / _Valor_Atual
            End If

        Catch ex As Exception
            ' Any exception in the arithmetic zeroes the operand and switches to overflow, leaving
            ' _Valor_Anterior untouched.
            _Valor_Atual = 0
            _Overflow = True
            Exit Sub

        End Try


        ' Results above fourteen nines are rejected: 99999999999999 + 1 sets overflow, and = then
        ' writes "=0" to the tape while the display reads "Overflow".
        If Temp > 99999999999999 Then
            _Valor_Atual = 0
            _Overflow = True
            Exit Sub
        End If


        _Valor_Atual = Temp

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        '       Limpa tudo

        _Overflow = False
        _Valor_Anterior = 0
        _Valor_Atual = 0
        _Texto_Digitado = ""
        _Operacao_Atual = Operacoes.Nada

        Atualiza_Tela()

        _Ponto_Digitado = False
        _Proximo_Tem_Ponto = False

        ' The tape is not emptied; a dashed line and a blank entry mark where the cleared
        ' calculation ended.
        Atualiza_Lista("------------------")
        Atualiza_Lista("")

    End Sub

    Private Sub B_Ponto_Click(sender As Object, e As RoutedEventArgs) Handles B_Ponto.Click

        If _Overflow = True Then
            Beep()
            Exit Sub
        End If

        ' Runs before the duplicate check, so a point right after = starts a fresh number even if
        ' the result had a separator.
        Inicia_Novo_Numero()

        If _Ponto_Digitado = True Then
            Beep()
            Exit Sub
        End If

        ' The separator itself does not change the value; it is kept in the text the next digits follow.
        _Texto_Digitado = Calculadora_Digitacao.Ponto(_Texto_Digitado, _Valor_Atual)
        _Proximo_Tem_Ponto = True
        _Ponto_Digitado = True
    End Sub

    Private Sub B_Mostrar_Resultado_Click(sender As Object, e As RoutedEventArgs) Handles B_Mostrar_Resultado.Click

        Dim an As New Storyboard

        ' Each click plays the opposite storyboard of the previous one; FindResource throws if
        ' either key is missing from the resources.
        If _Resultado_Aberto = False Then
            an = Me.FindResource("Mostrar_Resultados")
            _Resultado_Aberto = True
        Else
            an = Me.FindResource("Esconder_Resultados")
            _Resultado_Aberto = False
        End If

        an.Begin()

    End Sub

    Public Sub Atualiza_Lista(Texto As String)

        Dim Conteudo As New Conteudo_Fita

        Conteudo.Texto = Texto
        _Fita.Add(Conteudo)

        ' List(Of T) raises no change notifications, so the source is detached and reattached to
        ' make the list show the new entry.
        Lista_Historico.ItemsSource = Nothing
        Lista_Historico.ItemsSource = _Fita

    End Sub

    Public Enum Operacoes
        ''' <summary>
        ''' Nada is the value an unset _Operacao_Atual has, so a new control starts with no pending
        ''' operator.
        ''' </summary>
        Nada = 0
        Mais = 1
        Menos = 2
        Vezes = 3
        Dividido = 4
    End Enum

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Must follow InitializeComponent, since the named list control exists only after the XAML
        ' is loaded.
        Lista_Historico.ItemsSource = _Fita

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub B_Casas2_Click(sender As Object, e As RoutedEventArgs) Handles B_Casas2.Click
        _Qtde_Casas = 2
        Atualiza_Tela()
    End Sub
    Private Sub B_Casas4_Click(sender As Object, e As RoutedEventArgs) Handles B_Casas4.Click
        _Qtde_Casas = 4
        Atualiza_Tela()
    End Sub
    Private Sub B_Percento_Click(sender As Object, e As RoutedEventArgs) Handles B_Percento.Click

        ' Percent divides the current value by 100 after completing any pending operation: 50 %
        ' gives 0.5, and 200 + 50 % gives 250 / 100 = 2.5.
        Operacao_Digitada(Operacoes.Dividido)

        ' Put in place after the operator clears the operand, so = divides by 100.
        _Valor_Atual = 100

        B_Igual_Click(sender, New RoutedEventArgs)

    End Sub
    Private Sub B_InverteSinal_Click(sender As Object, e As RoutedEventArgs) Handles B_InverteSinal.Click

        _Valor_Atual = -_Valor_Atual
        ' The typed text is dropped, so later digits and backspace work from the negated value's
        ' own text.
        _Texto_Digitado = ""

        Atualiza_Tela()

    End Sub

    Private Sub B_Destacar_Click(sender As Object, e As RoutedEventArgs) Handles B_Destacar.Click

    End Sub

    Private Sub B_Fechar_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar.Click

        Fechar(False)

    End Sub

    Private Sub B_Minimizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Minimizar.Click

        Minimizar()

    End Sub


End Class
