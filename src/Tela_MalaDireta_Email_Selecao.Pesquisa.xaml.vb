' Runs the e-mail selection search behind a wait overlay and then tells the user how it went.
' Carregar_Tela shows an Espera_Circular whose auxiliary line is bound to Qtd_Registros. It then
' awaits Controlador_MalaDireta_Selecao.Pesquisar and hides the overlay before showing any dialog.
' When a Campo_Obrigatorio_Branco error is raised, its field name picks the input that holds the
' blank value. That input gets the error text, and its page is selected in Slider_Menu so the
' dialog can hand focus to it. On success, the e-mails may go to the clipboard, and the count is
' shown and logged.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows.Controls.Primitives
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Ambiente
Imports S9_Excecao

Partial Public Class Tela_MalaDireta_Email_Selecao
   Inherits JaltaRioTela_Acoplavel

   Private Async Sub Carregar_Tela()
      ' Passed to Exibir_TelaAsync below; hiding the overlay uses its own literal 300 instead.
      Dim tempo As Integer = 200

      ' B_Selecionar also stays the dialog's focus target unless a blank-field error names another
      ' control.
      B_Selecionar.Focus()

      Dim controle As Control = B_Selecionar
      ' Stays empty on success; any caught exception stores its message here, and a non-empty
      ' value later means the error dialog is shown instead of the results.
      Dim controleFocus As String = String.Empty

      Dim espera As New Espera_Circular
      espera.Tag = 1
      ' Both message lines are made visible so the auxiliary line can show the running count bound
      ' below.
      espera.Mensagem.Visibility = Windows.Visibility.Visible
      espera.Mensagem_Auxilixar.Visibility = Windows.Visibility.Visible

      ' No Source is set, so Qtd_Registros is resolved against the TextBlock's DataContext; a
      ' value of 42 renders as "Registros Gravados 42".
      espera.Mensagem_Auxilixar.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath("Qtd_Registros"), .StringFormat = "Registros Gravados {0}"})

      ' Awaited so the overlay is on screen before the search starts.
      Await Modulo_Animacoes.Exibir_TelaAsync(espera, Tela_Raiz, Tela_Em_Si, False, tempo, 0, True, Nothing, True, Nothing)

      Try
         ' Exceptions are caught here because this is an Async Sub that no caller can await;
         ' without the catch the overlay would never be hidden.
         Await Controlador_MalaDireta_Selecao.Pesquisar()
      Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
         Dim erro As Excecoes.Validacao.Campo_Obrigatorio_Branco = ex
         controleFocus = ex.Message
         ' Each case points controle at the input behind the blank field, marks that input with
         ' the message and selects the page holding it. An unlisted field name still shows the
         ' message, with focus left on B_Selecionar.
         Select Case erro.Nome_Campo
            Case "Tipo de Contato"
               controle = _UC_MalaDireta_Selecao_Contatos.Combo_Tipo_Contato_Preferencial
               _UC_MalaDireta_Selecao_Contatos.Combo_Tipo_Contato_Preferencial.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Contatos)(Nothing, Nothing)

            Case "Data Vencimento Final"
               controle = _UC_MalaDireta_Selecao_Geral.Venc_Fim
               _UC_MalaDireta_Selecao_Geral.Venc_Fim.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Geral)(Nothing, Nothing)

            Case "Data Vencimento Inicial"
               controle = _UC_MalaDireta_Selecao_Geral.Venc_Inicio
               _UC_MalaDireta_Selecao_Geral.Venc_Inicio.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Geral)(Nothing, Nothing)

            Case "Data Inicial Com Compras"
               controle = _UC_MalaDireta_Selecao_Compras.Data_Com_Compras_Inicial
               _UC_MalaDireta_Selecao_Compras.Data_Com_Compras_Inicial.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)(Nothing, Nothing)

            Case "Data Final Com Compras"
               controle = _UC_MalaDireta_Selecao_Compras.Data_Com_Compras_Final
               _UC_MalaDireta_Selecao_Compras.Data_Com_Compras_Final.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)(Nothing, Nothing)

            Case "Data Inicial Sem Compras"
               controle = _UC_MalaDireta_Selecao_Compras.Data_Sem_Compras_Inicial
               _UC_MalaDireta_Selecao_Compras.Data_Sem_Compras_Inicial.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)(Nothing, Nothing)

            Case "Data Inicial Com Valor"
               controle = _UC_MalaDireta_Selecao_Compras.Valor_Compras_Inicial
               _UC_MalaDireta_Selecao_Compras.Valor_Compras_Inicial.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)(Nothing, Nothing)

            Case "Data Final Com Valor"
               controle = _UC_MalaDireta_Selecao_Compras.Valor_Compras_Final
               _UC_MalaDireta_Selecao_Compras.Valor_Compras_Final.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)(Nothing, Nothing)

            Case "Compras"
               controle = _UC_MalaDireta_Selecao_Compras.Compras_Tipo
               _UC_MalaDireta_Selecao_Compras.Compras_Tipo.Mensagem_Erro = ex.Message
               Slider_Menu.Seleciona_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)(Nothing, Nothing)
         End Select
      Catch ex As Exception
         ' Any other failure shows only its message, and focus goes back to B_Selecionar.
         controleFocus = ex.Message
      End Try

      ' Reached on every path, so the overlay is gone before any dialog appears.
      Await Modulo_Animacoes.Ocultar_TelaAsync(espera, 300, 0, True, False, Nothing)

      If Not String.IsNullOrEmpty(controleFocus) Then
         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", controleFocus, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, controle, Nothing, "", TextAlignment.Center, False, True, False)
      Else
         ' A zero count skips the clipboard, the count dialog and the count log entry, but the
         ' Gravar_Log entry at the end is still written.
         If Controlador_MalaDireta_Selecao.Qtd_Registros > 0 Then
            ' Either flag triggers the copy; this method does not format Emails itself and copies
            ' the text exactly as the controller provides it.
            If Controlador_MalaDireta_Selecao.Colar_Area_Transf Or Controlador_MalaDireta_Selecao.Colar_Area_Transf_Virgula Then
               ' Cleared first so the clipboard ends up holding only the selected e-mails.
               Clipboard.Clear()
               Clipboard.SetText(Controlador_MalaDireta_Selecao.Emails)
               Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Os e-mails foram colocados na área de transferência do Windows. Você pode colá-los,  usando o atalho Ctrl+V, em um aplicativo como o Bloco de Notas por exemplo.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            End If
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Registro(s) selecionado(s): " & Controlador_MalaDireta_Selecao.Qtd_Registros,
                             Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Selecionar, "", TextAlignment.Center, False, True, False)

            ' Written whenever records were found, regardless of the Gravar_Log setting checked
            ' below.
            Dim msg As String = "Selecionou " & Controlador_MalaDireta_Selecao.Qtd_Registros & " registro(s)"
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.MALA_DIRETA, S9_Classe_Dados.Util.Log.[Enum].Telas.MALA_DIRETA_SELECAO, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.NAO_DEFINIDA, msg)
         Else
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Mala Direta", "Não foram encontrados registros com os filtros informados.",
                             Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Selecionar, "", TextAlignment.Center, False, True, False)
         End If

         ' Runs for zero and non-zero counts alike, but only when
         ' Ambiente.Filial_Atual.Instancia.Gravar_Log is set.
         If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            Grava_Log("Buscou / Selecionou registros", Funcoes_Util_Dados.Tipo_Log.Exibir_Tela, "Registros Encontrados " & Controlador_MalaDireta_Selecao.Qtd_Registros)
         End If
      End If

   End Sub
End Class
