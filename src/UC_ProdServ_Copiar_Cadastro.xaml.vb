' A WPF control that saves a copy of the parent screen's current product under a new code.
' B_Copiar_Click normalizes and checks the typed code, then Copiar_Cadastro saves the copied row
' on a background task while the copy button is disabled. On success, the dialog's callback opens
' the new row for editing in the parent screen and hides this control. The key handlers filter
' what can be typed in the code box and map F2 and Escape to copy and cancel. Tela_Pai must be set
' before any handler runs, because every path reads it.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_ProdServ_Copiar_Cadastro

    Public Property Tela_Pai As Tela_ProdServ

    ''' <summary>
    ''' Runs only after B_Copiar_Click's checks pass. If the save fails, it shows an error dialog
    ''' and returns before the success dialog.
    ''' </summary>
    Private Async Sub Copiar_Cadastro()

        Dim D As New Classe_ProdServ()

        ' The row comes from the parent controller's current row through Copiar_Entidade, and only
        ' its Codigo is replaced.
        D.Linha = Tela_Pai.Controlador_Produtos.Linha.Copiar_Entidade

        D.Linha.Codigo = Novo_Codigo.Text

        ' The F2 handler checks IsEnabled, so disabling the button here stops a second save from
        ' starting while the first is still running.
        B_Copiar.IsEnabled = False

        Try

            Await Task.Run(Sub() D.Gravar_Linha())

        Catch ex As Exception

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Não foi possível copiar o produto. " & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MAXIMO_1_1,
                           Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        Finally

            ' The button is re-enabled after both success and failure, including when the Catch
            ' block exits early.
            B_Copiar.IsEnabled = True

        End Try

        Dispatcher.Invoke(Sub()
                              Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Produto copiado.", Nothing, Nothing, False, "",
                                             Tamanhos_Dialogo_Modal.MAXIMO_1_1, Nothing, B_Cancelar,
                                             Sub()
                                                 ' Opens the saved row through its Ordem, then closes
                                                 ' this control the same way the cancel button does.
                                                 Tela_Pai.Editar(D.Linha.Ordem, True, 0, True)
                                                 B_Cancelar_Click()
                                             End Sub, "", TextAlignment.Center, False, True, False)
                          End Sub)

    End Sub
    Private Sub Codigo_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Novo_Codigo.PreviewKeyDown

        ' Impede que o usuário digite espaço no campo código

        If e.Key = Key.Space Then e.Handled = True

    End Sub
    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Novo_Codigo.PreviewTextInput

        ' Executa a função que valida o caractere digitado em tempo real

        Dim ch As String

        If Tela_Pai.Controlador_Produtos.Configuracao.CODIGO_NUMERICO Then

            ch = Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False)

        Else

            ch = Funcoes.Verifica_Tecla_Codigo(CChar(e.Text), True)

        End If

        ' The empty check has to stay ahead of the Asc test, because Asc fails on an empty string.
        ' A returned null character also means the key is rejected.
        If ch = "" Or ch = " " Then

            e.Handled = True

        ElseIf Asc(ch) = 0 Then

            e.Handled = True

        End If

    End Sub
    Private Sub UC_Cli_For_Copiar_Cadastro_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        If e.Key = Key.F2 Then

            If B_Copiar.IsEnabled = True Then B_Copiar_Click()

        ElseIf e.Key = Key.Escape Then

            If B_Cancelar.IsEnabled = True Then B_Cancelar_Click()

        Else

            ' Only F2 and Escape stay marked as handled, so every other key still reaches the
            ' controls.
            e.Handled = False

        End If
    End Sub

    Private Sub B_Copiar_Click() Handles B_Copiar.Click

        Dim resultado As String

        If IsNumeric(Novo_Codigo.Text) Then

            ' Numeric codes lose leading zeros, for example "007" becomes "7" and "000" becomes
            ' "0". The "0" result is then rejected by the next check.
            Novo_Codigo.Text = CDec(Novo_Codigo.Text).ToString

        End If

        If Novo_Codigo.Text = "" Or Novo_Codigo.Text = "0" Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Novo Código' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MAXIMO_1_1,
                           Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Novo_Codigo.Mensagem_Erro = "O campo 'Novo Código' deve ser preenchido."

            Exit Sub

        End If

        If Novo_Codigo.Text = Tela_Pai.Controlador_Produtos.Linha.Codigo Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O código informado é igual ao atual. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MAXIMO_1_1,
                           Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' A non-empty result is the product that already holds this code, and it is shown to the
        ' user.
        resultado = Tela_Pai.Controlador_Produtos.Busca_Codigo_Repetido(Novo_Codigo.Text)

        If resultado <> "" Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O código informado já está em uso pelo produto " & resultado, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MAXIMO_1_1,
                           Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' This check runs separately from the one above and catches codes already used by grade
        ' products.
        If Tela_Pai.Controlador_Produtos.Pesquisar_Codigo_Prod_Repitido_Na_Grade(Novo_Codigo.Text) = True Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "O código informado já está em uso por um produto do tipo Grade.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MAXIMO_1_1,
               Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Copiar_Cadastro()

    End Sub
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click

        ' Hides the control over 300 and then returns keyboard focus to the next element of the
        ' parent screen.
        Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)

    End Sub

    Private Sub UC_ProdServ_Copiar_Cadastro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Moves focus to the next element in tab order so the user can start typing without
        ' clicking.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

End Class
