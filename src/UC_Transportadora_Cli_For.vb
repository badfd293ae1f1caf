' Code-behind for a panel that calls the carrier controller's Gerar_Cli_For from the parent
' UC_Tela_Transportadora. The save button's validation event first requires a nonzero code when
' Informar_Codigo is checked, then calls the controller and hides the panel. Any failure sets
' Ocorreu_Erro and shows a dialog, leaving the panel open. Escape and F2 act as the Voltar and
' Gravar buttons, and choosing automatic generation resets the code to zero.
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes

Public Class UC_Transportadora_Cli_For
    ''' <summary>
    ''' Nothing is cached here, so each access walks the logical tree again.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As UC_Tela_Transportadora
        Get
            Return Arvore_Logica.Localiza_Logical_Parent(Of UC_Tela_Transportadora)(Me)
        End Get
    End Property

#Region "Botões da tela"

    Private Sub UC_Transportadora_Cli_For_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            ' Each key acts only while its button is enabled; marking the event handled keeps the
            ' key from reaching other handlers.
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    e.Handled = True
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    e.Handled = True
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If
        End Select
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Call Ocultar_Tela(Me, 300)
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As System.Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' A code of 0 counts as empty, so a manually entered 0 is rejected; the message is shown
        ' both in a dialog and on the field itself.
        If Informar_Codigo.IsChecked = True AndAlso Codigo_Cli_For.Valor = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Código' deve ser preenchido.", , , , , , , Codigo_Cli_For)
            Codigo_Cli_For.Mensagem_Erro = "O campo 'Código' deve ser preenchido."
            e.Ocorreu_Erro = True
            Exit Sub
        End If
        Dim ErroGerado As Exception
        Try
            Tela_Pai.Controlador.Controlador_Transportadora.Gerar_Cli_For(Informar_Codigo.IsChecked, Codigo_Cli_For.Valor)
            ' The panel is hidden only when Gerar_Cli_For returns without throwing.
            Call Ocultar_Tela(Me, 300)
        Catch ex As Exception
            ErroGerado = ex
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ErroGerado.Message, , , , , , , B_Gravar)
            Exit Sub
        End Try
    End Sub

    Private Sub Gerar_Codigo_Automaticamente_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Gerar_Codigo_Automaticamente.Checked
        ' Zero is the value validation treats as empty, so switching to automatic generation
        ' discards any code typed earlier.
        Codigo_Cli_For.Valor = 0
    End Sub

#End Region

End Class
