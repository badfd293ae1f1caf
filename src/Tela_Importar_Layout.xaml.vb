' Imports a print layout file chosen by the user. A wait overlay is shown, and the layout
' controller reads the file. The item list is then converted, and the import is flagged. A license
' exception shows a notice about the separately sold Label module, and any other error shows its
' message. Both catches end the error there, so the overlay is hidden after success and after
' failure alike.
Imports System.Windows.Forms
Imports S9_Excecao
Imports S9_Funcoes

Partial Public Class PrintLayoutScreen

#Region "Botões Importar"

    Private Async Sub Menu_Importar_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        Dim OpenFileBox As New OpenFileDialog
        With OpenFileBox

            .Filter = "Arquivo de Layout (*.LN9; *.LT9; *.TO9; *.RB9; *.CB9; *.CC9; *.EP9; *.EM9)|*.LN9; *.LT9; *.TO9; *.RB9; *.CB9; *.CC9; *.EP9; *.EM9"
            .Multiselect = False

            ' Cancelling or getting an empty file name leaves before any state is touched, so no
            ' overlay is shown.
            If .ShowDialog = Windows.Forms.DialogResult.Cancel OrElse .FileName.Length = 0 Then Exit Sub

            Me._DC.Forcar_Carregar(True)
            Me._Espera_Circular_Editar = New S9_Funcoes.Espera_Circular
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular_Editar, Me.Tela_Raiz, Me.Tela_em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)


            Try
                ' The flag is set before the import starts and stays True after this handler,
                ' whether or not the import succeeds.
                Me._Nao_Validar = True
                Await Me.Controlador_Layout.Importar_Arquivo(.FileName)

                Me.Converte_Lista_Itens(False)
                ' This is reached only if both the import and the conversion finish without
                ' throwing.
                Me._Importou_Layout = True

            Catch ex As Excecoes.Gerais.Licensa_InvalidaException

                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "O módulo Label, vendido separadamente, permite a impressão de etiquetas em impressoras térmicas." & vbCrLf & vbCrLf & "Consulte o site www.fornecedor.example para obter maiores informações.", Nothing, Nothing, False, "", 1, Nothing, Me.Menu_Importar, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)

            Catch ex As Exception
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", 1, Nothing, Nothing, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
            End Try


            ' This runs after success or after either handled error. Clearing the field drops the
            ' reference to the finished overlay.
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular_Editar, 200, 0, True, Nothing, False, Nothing)
            Me._Espera_Circular_Editar = Nothing


        End With


    End Sub
#End Region

End Class
