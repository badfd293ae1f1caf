' Handles the NFC-e section of the branch parameter screen: help buttons that open popups, plus
' editing and removing the NFC-e DANFE logo. Every action reaches the enclosing parameter screen
' through Tela_Pai. It uses that screen's DChecker to load and read the image control, its
' Controlador.Linha to hold the logo data, and Grava_Log to record changes. Edit and remove both
' confirm through a Dialogo and finish in a Dialogo_Concluido handler, so the row changes only
' after the user answers. Editing when no image is present skips the question and goes straight to
' selection.
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Parametros_Filial_NFCe


#Region "Objetos de controle de tela"

    Private _Tela_Pai As Tela_Parametros_Filial

    ''' <summary>
    ''' The parent screen is found lazily by walking up the visual tree from this control, then
    ''' cached. While no parent is found, the field stays Nothing and the search repeats on the next
    ''' access.
    ''' </summary>
    Private Property Tela_Pai As Tela_Parametros_Filial
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Parametros_Filial)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property

#End Region


    Private Sub B_Ajuda_Copias_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Copias.MouseUp
        ' Static keeps this popup reference across clicks for this instance. A new help popup is
        ' created only when none exists yet or the last one reports Fechado, so clicks while it is
        ' still open do nothing.
        Static _Ajuda_Botao_Editar_Logo As Ajuda_NFe_Copias
        If _Ajuda_Botao_Editar_Logo Is Nothing OrElse _Ajuda_Botao_Editar_Logo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Botao_Editar_Logo = New Ajuda_NFe_Copias()
            _Ajuda_Botao_Editar_Logo.Mostrar(Me, B_Ajuda_Copias, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Same guarded pattern as the copies help button, with its own static popup, so each help
    ''' button tracks its popup separately.
    ''' </summary>
    Private Sub B_Ajuda_Token_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Token.MouseUp
        Static _Ajuda_Botao_Editar_Logo As Ajuda_UC_NFCe_Tokens
        If _Ajuda_Botao_Editar_Logo Is Nothing OrElse _Ajuda_Botao_Editar_Logo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Botao_Editar_Logo = New Ajuda_UC_NFCe_Tokens()
            _Ajuda_Botao_Editar_Logo.Mostrar(Me, B_Ajuda_Token, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Same guarded pattern again; this button's popup is independent of the token and copies
    ''' popups.
    ''' </summary>
    Private Sub B_Ajuda_NFce_Email_Automatico_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_NFce_Email_Automatico.MouseUp
        Static _Ajuda_Botao_Editar_Logo As Ajuda_NFCe_Email_Automatico
        If _Ajuda_Botao_Editar_Logo Is Nothing OrElse _Ajuda_Botao_Editar_Logo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Botao_Editar_Logo = New Ajuda_NFCe_Email_Automatico()
            _Ajuda_Botao_Editar_Logo.Mostrar(Me, B_Ajuda_NFce_Email_Automatico, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads a JPG through Le_Foto_JPG, which reports problems by filling Mensagem by reference. A
    ''' non-empty message is shown and nothing is stored. Nova_Foto only chooses which log entry is
    ''' written: True for a first logo, False for a replacement.
    ''' </summary>
    Private Sub Alteracao_Foto_Logotipo_NFCe_Concluida(Nova_Foto As Boolean)
        Dim Mensagem As String = ""
        Dim Foto_Comprida As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(250L, Mensagem, 642, 804)

        If Mensagem <> "" Then
            ' ***** Mostra a mensagem na tela
            Dim Dialogo As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Remover_Logo_NFCe, False, "", True, False)
            Exit Sub

        Else
            ' ***** Le a imagem da tela
            Tela_Pai.DChecker.Ler_Imagem(Logotipo_Danfe_NFCe, False)
            B_Editar_Logo_NFCe.Focus()

            ' An empty result with no message leaves both the row's logo and the log untouched.
            If Foto_Comprida <> "" Then
                Tela_Pai.Controlador.Linha.NFCe_Logotipo_Danfe = Foto_Comprida

                If Nova_Foto Then
                    ' ***** Gera o log
                    Tela_Pai.Grava_Log("Gravou um logotipo. Tamanho: Logotipo Danfe NFC-e", Funcoes_Util_Dados.Tipo_Log.Tela_Cadastro_Imagem)
                Else
                    ' ***** Gera o log
                    Tela_Pai.Grava_Log("Alterou um logotipo. Tamanho: : Logotipo Danfe NFC-e", Funcoes_Util_Dados.Tipo_Log.Tela_Alterou_Imagem)
                End If
            End If

        End If
    End Sub

    Private Sub B_Editar_Logo_NFCe_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Editar_Logo_NFCe.Click
        ' Forces a load before testing Imagem, so the choice between confirming and selecting
        ' directly is based on loaded data.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        If Not IsNothing(Logotipo_Danfe_NFCe.Imagem) Then
            ' ***** Mostra a tela de confirmação
            Dim Dialogo As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Alterar", "Deseja realmente alterar essa logo?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Remover_Logo_NFCe, False, "", True, False)

            ' ***** Associa a tela de confirmação
            AddHandler Dialogo.Dialogo_Concluido, Sub(Dados_Dialogo As S9_Funcoes.Dialogo, eventos As S9_Funcoes.Dialogo_Concluido_EventArgs)
                                                      ' Runs after the user answers. Only "Sim" proceeds,
                                                      ' and it passes False, so the log records an
                                                      ' alteration rather than a new logo.
                                                      If Dados_Dialogo.Botao_Selecionado = "Sim" Then
                                                          Alteracao_Foto_Logotipo_NFCe_Concluida(False)
                                                      End If
                                                  End Sub

            ' Leaving here stops the selection from starting before the user confirms; the handler
            ' above continues the flow.
            Exit Sub
        Else
            ' ***** Vai direto para selecionar uma nova foto
            Alteracao_Foto_Logotipo_NFCe_Concluida(True)
        End If
    End Sub

    Private Sub B_Remover_Logo_NFCe_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Remover_Logo_NFCe.Click
        ' ***** Joga o foco para outro lugar
        B_Editar_Logo_NFCe.Focus()

        ' ***** Le a imagem da tela
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.DChecker.Ler_Imagem(Logotipo_Danfe_NFCe, False)

        ' ***** Mostra a tela de confirmação
        Dim Dialogo As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover essa imagem de fundo de menu?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Remover_Logo_NFCe, False, "", True, False)
        Dialogo.Name = "Apagar_Foto_Confirmacao"

        ' ***** Associa a tela de confirmação
        AddHandler Dialogo.Dialogo_Concluido, AddressOf Dialogo_Apagar_Foto_Logo_NFCe_Concluido

    End Sub

    Private Sub Dialogo_Apagar_Foto_Logo_NFCe_Concluido(Dialogo As Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
        ' Only "Não" cancels. Any other answer, such as "Sim", clears the logo by setting
        ' NFCe_Logotipo_Danfe to an empty string, moves focus, and writes a removal log entry.
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        ' ***** Remove a foto da linha
        Tela_Pai.Controlador.Linha.NFCe_Logotipo_Danfe = String.Empty

        ' ***** Fecha a edição
        B_Remover_Logo_NFCe.Focus()

        ' ***** Gera o log
        Tela_Pai.Grava_Log("Removeu uma imagem de fundo de menu.", Funcoes_Util_Dados.Tipo_Log.Tela_Removeu_Imagem)
    End Sub

End Class
