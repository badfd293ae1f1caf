' A WPF control that opens a cash-register movement screen. The user picks a branch (Filial) and a
' register (Caixa) through lookup dialogs. From there the user either starts the movement or
' closes the day. All data and operations go through the parent screen's Controlador, which the
' Tela_Pai property finds. The F2, F4 and Escape keys run the same handlers as the buttons.
' Closing the day takes three steps: an edition check, a permission check, then a confirmation
' balloon whose success handler calls the controller and writes a log entry.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Detalhe
Imports S9_Classe_Dados
Imports S9_Telas.Tela_Caixa_Movimento_v2
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Recursos
Imports S9_Ambiente
Imports S9_Funcoes.Seguranca.Classe_Segurancas
Imports S9_Funcoes.Biblioteca
Imports S9_Classe_Dados.Util.Log


Public Class UC_Caixa_Movimento_Inicio_v2

    '/               =================================================================
    '/               |        Classes            ====================================
    '/               =================================================================
#Region "Classes"
    Public ReadOnly Property Tela_Pai As Tela_Caixa_Movimento_v2
        Get
            ' A Static local in an instance property is kept per instance. The visual-tree search
            ' therefore runs until it finds a parent, and the result is cached after that. If no
            ' ancestor is found, the search is tried again on the next call.
            Static tela As Tela_Caixa_Movimento_v2 = Nothing

            If tela Is Nothing Then
                tela = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me)
            End If

            Return tela
        End Get
    End Property
#End Region
#Region "Espera"
    ''' <summary>
    ''' Holds the wait indicator between Insere_Espera_Circular and Remove_Espera_Circular.
    ''' </summary>
    Private _Espera_Inicio As Espera_Circular

    Private Sub Insere_Espera_Circular()
        _Espera_Inicio = New Espera_Circular


        Modulo_Animacoes.Exibir_Tela(
         _Espera_Inicio,
         Tela_Pai.Tela_Raiz,
         Tela_Em_Si,
         True,
         300, 0)
    End Sub

    Private Sub Remove_Espera_Circular(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)

        Modulo_Animacoes.Ocultar_Tela(_Espera_Inicio,
                                         300, , True, Callback)

        ' The field is cleared as soon as the 300 ms fade starts, so the next insert builds a new
        ' indicator.
        _Espera_Inicio = Nothing
    End Sub


#End Region
#Region "Funções"

    Private Sub Iniciar_Movimentacao()
        Try
            Tela_Pai.Controlador.Validar()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Any field name other than "Filial" is mapped to the Caixa control. Controle is typed
            ' Object, so Mensagem_Erro is set through late binding.
            Dim Controle As Object = If(ex.Nome_Campo = "Filial", Filial, Caixa)
            Controle.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Componente_Pai:=Controle)
            Exit Sub
        End Try
        ' This is reached only when validation passes. The control then fades itself out over 300
        ' ms. Exceptions other than Campo_Obrigatorio_Branco are not caught here.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

#End Region
#Region "Controles"

    Private Sub UC_Caixa_Movimento_Inicio_v2_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The event is marked handled by default. The Case Else branch resets this, so other keys
        ' keep routing normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' A shortcut does nothing while its button is disabled. Focus moves to the button
                ' before the click handler runs.
                If B_Movimentar.IsEnabled Then
                    B_Movimentar.Focus()
                    B_Movimentar_Click()
                End If
            Case Key.F4
                If B_Fechar_Dia.IsEnabled Then
                    B_Fechar_Dia.Focus()
                    B_Fechar_Dia_Click()
                End If
            Case Key.Escape
                B_Sair_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
#Region "Fechar Dia"


    Private Sub B_Fechar_Dia_Click() Handles B_Fechar_Dia.Click

        ' The edition check runs before the per-user permission check.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(
             Tela_Pai.Tela_Raiz,
             Tela_Em_Si,
             "Atenção",
             "Essa função é exclusiva das versões Corporate / Corporate Plus.",
             Componente_Pai:=B_Fechar_Dia)

            Return
        End If


        ' The check uses the current user's Ordem against the "Movimentacao_Caixa" area with
        ' alteration rights. A false result stops the close.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Movimentacao_Caixa", Seguranca.Classe_Segurancas.Tipo_Funcao.Alteracao, B_Fechar_Dia,
        "O Usuário " & Ambiente.Usuario_Atual.Instancia.Apelido & " não pode fazer alterações nos caixas.") Then
            Exit Sub
        End If


        ' The close itself is not done here. It happens in the Verifica_Sucesso handler after the
        ' user confirms the balloon.
        Balao_Confirmar_Fechar_Dia.Iniciar()

    End Sub


    Private Sub Balao_Confirmar_Fechar_Dia_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Confirmar_Fechar_Dia.Verifica_Sucesso
        Dim Nome_Campo_Valor As String
        ' B_Sair anchors the dialog for generic errors and for field names other than Filial or
        ' Caixa.
        Dim Controle As Object = B_Sair
        Dim Mensagem As String = ""


        Try
            Tela_Pai.Controlador.Fechar_Dia(Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar,
                                            Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar)

            ' Sucesso is set to True only when Fechar_Dia returns without throwing. The log entry
            ' is written after that.
            e.Sucesso = True

            'Gerar Log ======================================================================================================================================

            Nome_Campo_Valor = "Realizou o Fechamento do Caixa " & Tela_Pai.Controlador.Detalhe_Caixa.Valor_Chave & " - " & Tela_Pai.Controlador.Detalhe_Caixa.Valor_Detalhe
            Log.Escrever([Enum].Modulo.Financeiro,
                 [Enum].Telas.Caixa_Movimentacao,
                 [Enum].Acao_INTERMEDIARIO.Fechamento_Dia,
                 Nome_Campo_Valor)

            'Gerar Log ======================================================================================================================================

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            If ex.Nome_Campo = "Filial" Then
                Controle = Me.Filial
                Controle.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Caixa" Then
                Controle = Me.Caixa
                Controle.Mensagem_Erro = ex.Message
            End If

            Mensagem = ex.Message
        Catch ex As Exception
            Mensagem = ex.Message
        End Try

        ' An empty Mensagem means no exception occurred. Any error dialog opens in the callback,
        ' after the wait indicator has finished fading.
        If Mensagem <> "" Then
            Remove_Espera_Circular(Sub()
                                         Dialogo.Exibir(
                                          Tela_Pai.Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          Mensagem,
                                          Componente_Pai:=Controle)
                                     End Sub)
        Else
            Remove_Espera_Circular()
        End If


    End Sub

#End Region
#End Region
#Region "Inicialização"

    Private Sub UC_Caixa_Movimento_Inicio_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


        ' Loaded can fire again when the control re-enters the visual tree. This per-instance flag
        ' makes the setup run only the first time.
        Static Carregado As Boolean = False

        If Carregado Then
            Exit Sub
        End If

        Carregado = True

        ' The current date comes from the database server, not the local clock, and is stored as
        ' dd/MM/yyyy text.
        Tela_Pai.Controlador.Data_Atual = CStr(Format(Tela_Pai.Controlador.MSSQL_GetDate, "dd/MM/yyyy"))


        ' When the register cannot be changed, focus goes straight to the movement button.
        ' Otherwise it goes to the Caixa field.
        If Not Tela_Pai.Controlador.Permite_Alterar_Caixa Then
            B_Movimentar.Focus()
        Else
            Caixa.Focus()
        End If

    End Sub

#End Region
#Region "Controles"
    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa

        ' The branch search is pre-filtered with the text already typed in the Filial field.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Caixa, , Filial.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Componente_Filtrar:=Filial)

    End Sub

    Private Sub Caixa_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa.Clicou_Lupa

        ' A Valor_Salvar of Nothing or 0 both mean no branch is chosen. A branch is required
        ' before registers can be searched.
        If Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Filial.Mensagem_Erro, Componente_Pai:=Filial)

            Exit Sub
        End If

        Tela_Pai.Controlador.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Caixas - Busca", B_Movimentar, Nothing, Caixa.Text, Componente_Filtrar:=Caixa)


    End Sub
#End Region

#Region "Bottom"
    ''' <summary>
    ''' The button click and the F2 shortcut both start here.
    ''' </summary>
    Private Sub B_Movimentar_Click() Handles B_Movimentar.Click
        Iniciar_Movimentacao()
    End Sub

#Region "Sair"


    Private Sub B_Sair_Click() Handles B_Sair.Click
        ' The Sair button and the Escape key both close the parent screen.
        Tela_Pai.Fechar()
    End Sub


#End Region
#End Region

End Class
