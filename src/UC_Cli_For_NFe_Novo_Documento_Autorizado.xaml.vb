' A WPF user control for entering or editing an authorized document for the customer/supplier
' shown on the parent screen, working on the current row (Linha) of the parent's
' authorized-documents controller. A DirtyChecker watching Grid_Conteudo turns the save button on
' and off as unsaved changes appear and go. Saving runs through the save button's Valida_Gravacao
' event, which writes the row, updates the in-memory Lista, reloads the documents for the parent's
' customer/supplier and restarts change tracking. F2, F5 and Escape trigger save, new and back,
' and new and back first confirm before discarding changes.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Ambiente

Public Class UC_Cli_For_NFe_Novo_Documento_Autorizado
    Public Property Tela_Pai As Tela_Cli_For

    ''' <summary>
    ''' Created in Loaded, not in the constructor, so every handler that uses it relies on the
    ''' control having loaded first.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Sub New(Tela_Pai As Tela_Cli_For)
        InitializeComponent()
        _Tela_Pai = Tela_Pai
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Cli_For_NFe_Novo_Documento_Autorizado_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Set before the Select and cleared only in Case Else, so F2, F5 and Escape are swallowed
        ' even when their button is disabled.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    Call B_Gravar.Focus()
                    Call B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then
                    Call B_Novo.Focus()
                    Call B_Novo_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    Call B_Voltar.Focus()
                    Call B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Controle_com_erro As Control = B_Gravar
        Dim Mensagem_Erro As String = ""

        ' An offline base whose parent customer/supplier has Alteracoes_Off_Line equal to zero
        ' blocks the save, shows why and sets the error flag so the button treats the save as
        ' failed.
        If Ambiente.Banco_Dados.Base_OffLine AndAlso Tela_Pai.Controlador_Cli_For.Linha.Alteracoes_Off_Line = 0 Then
            Call S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Apenas novos cadastros de Clientes/Fornecedores serão exportados para a base online.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, B_Novo, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try
            ' Ordem equal to zero marks a row not yet stored; it is read before Gravar_Linha so
            ' the add-or-update choice below reflects the row as it was before the write.
            Dim Novo_Registro As Boolean = (Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Linha.Ordem = 0)

            Call Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Gravar_Linha()

            If Novo_Registro Then
                ' The new record is read back from the context's set by the row's Ordem and
                ' appended to Lista.
                Dim Novo = (From Documento In Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Contexto_Lista.Set(Of Documentos_Autorizados_XML)() Where Documento.Ordem = Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Linha.Ordem).FirstOrDefault()
                Call Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Lista.Add(Novo)
            Else
                ' For an existing record, the row's values are copied into the matching Lista
                ' entry; if no entry matches, nothing is copied.
                Dim Alterado = (From Documento As Documentos_Autorizados_XML In Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Lista Where Documento.Ordem = Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Linha.Ordem).FirstOrDefault()
                If Alterado IsNot Nothing Then
                    Call JaltaRio_Funcoes.Objetos.Transfere_Dados(Of Documentos_Autorizados_XML, Documentos_Autorizados_XML)(Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Linha, Alterado, Nothing, Nothing, True)
                End If
            End If

            ' Reached only when the save raised nothing, since any exception jumps to a Catch;
            ' reloading by the parent's Ordem and restarting the checker make the saved state the
            ' new baseline.
            Call Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Pesquisar(Tela_Pai.Controlador_Cli_For.Linha.Ordem, False)

            Call _DChecker.Start()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            Mensagem_Erro = ex.Message
            ' Only CPF and CNPJ get a field marker here; any other field name leaves B_Gravar as
            ' the control the dialog is given.
            Select Case ex.Nome_Campo
                Case "CPF"
                    Controle_com_erro = Me.CPF
                    Me.CPF.Mensagem_Erro = ex.Message
                Case "CNPJ"
                    Controle_com_erro = Me.CNPJ
                    Me.CNPJ.Mensagem_Erro = ex.Message
            End Select
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Mensagem_Erro = ex.Message
            Select Case ex.Nome_Campo
                Case "Nome"
                    Controle_com_erro = Me.Nome
                    Me.Nome.Mensagem_Erro = ex.Message
                Case "Tipo"
                    Controle_com_erro = Me.Tipo
                    Me.Tipo.Mensagem_Erro = ex.Message
                Case "CPF"
                    Controle_com_erro = Me.CPF
                    Me.CPF.Mensagem_Erro = ex.Message
                Case "CNPJ"
                    Controle_com_erro = Me.CNPJ
                    Me.CNPJ.Mensagem_Erro = ex.Message
            End Select
        Catch ex As System.Exception
            e.Ocorreu_Erro = True
            Mensagem_Erro = ex.Message
        End Try

        ' An empty message means the save succeeded; the offline case already showed its own
        ' dialog and exited.
        If Mensagem_Erro <> "" Then
            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_com_erro, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
        End If
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Declining the prompt keeps the current row untouched.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return
        Me.Nome.Focus()

        Call Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Nova_Linha()

        Call _DChecker.Start()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' Hides this control over 300 ms, then gives focus back to the parent's add-document
        ' button.
        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                        Sub()
                            Call Tela_Pai.UC_NFe.Button_Adiciona_Documento.Focus()
                        End Sub, False, Nothing)
    End Sub

    Private Sub UC_Cli_For_NFe_Novo_Documento_Autorizado_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again whenever the control re-enters the visual tree; this per-instance
        ' Static flag keeps the checker's creation and the first focus move to the first load.
        Static Ja_foi_Carregada As Boolean = False
        If Ja_foi_Carregada Then Exit Sub
        Ja_foi_Carregada = True

        _DChecker = New DirtyChecker With {.Container = Grid_Conteudo}
        Call _DChecker.Start()

        ' Moves focus to the first focusable element after the control itself.
        Call Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
End Class
