' Edits extra branch settings on the hosting parameters screen's Controlador.Linha: which computer
' runs automatic updates, the menu background image, and a check that runs before per-state
' version control is switched on. Each handler gets the host screen through Tela_Pai and writes
' straight into the controller row. Confirmations use Dialogo instances whose Dialogo_Concluido
' handlers make the change, so nothing changes until the user answers, and "Não" leaves the row as
' it was. Image edits compare the new value with the parent's Imagem_Fundo_Original to set
' Mudou_Foto, then call DChecker.Envia_DirtyChanged(False).
Imports System.ComponentModel
Imports System.Windows

Imports S9_Classe_Dados
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes

Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes

Imports JaltaRioControls


Public Class UC_Parametros_Filial_Adicionais
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' WithEvents lets the Handles clause on the completion handler below attach to whichever
    ''' dialog is stored here, so each reassignment rewires that handler to the newest confirmation.
    ''' </summary>
    Private WithEvents _Dialogo_Trocar_Computador As Dialogo
    ''' <summary>
    ''' Kept between clicks so that a second click does not open another help popup while one is
    ''' still showing.
    ''' </summary>
    Dim Popup_Ajuda_Atualizacoes As Ajuda_Atualizacoes

    ReadOnly Property Tela_Pai As Tela_Parametros_Filial
        Get
            ' Looked up again on every access instead of being cached, so each handler depends on
            ' this control sitting inside a Tela_Parametros_Filial in the visual tree when it
            ' runs.
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Parametros_Filial)(Me, Nothing)
        End Get
    End Property

    Private Sub _Dialogo_Trocar_Computador_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Trocar_Computador.Dialogo_Concluido

        ' Any answer other than "Não" takes the current machine's name, and "Sim" is the only
        ' other button offered.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Tela_Pai.Controlador.Linha.Nome_Computador_Atualizacao_Automatica = My.Computer.Name

    End Sub

    Private Sub B_Utilizar_Este_Computador_Click(sender As Object, e As RoutedEventArgs) Handles B_Utilizar_Este_Computador.Click

        Tela_Pai.DChecker.Forcar_Carregar(True)

        ' A stored name that is not blank after trimming means another computer may already own
        ' the updates, so the user must confirm the overwrite. A stored value of "   " trims to
        ' length 0 and is replaced directly at the assignment further down.
        If Tela_Pai.Controlador.Linha.Nome_Computador_Atualizacao_Automatica.Trim.Length > 0 Then
            _Dialogo_Trocar_Computador = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                     "Atenção",
                                                     "Deseja realmente que este computador seja o responsável pelas atualizações do Shop 9?",
                                                     {"Sim", "Não"},
                                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                                     Tamanhos_Dialogo_Modal.Media, Nothing, B_Utilizar_Este_Computador, False, "", True, False)

            ' Leaves before the direct assignment, so the name is only written by the completion
            ' handler once the user answers.
            Exit Sub
        End If

        Tela_Pai.Controlador.Linha.Nome_Computador_Atualizacao_Automatica = My.Computer.Name

    End Sub

    Private Sub B_Alterar_Foto_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto.Click

        Dim Mensagem_Erro As String = ""
        Dim DialogoFoto As Dialogo

        ' With an image already set, the user confirms the replacement first. With no image, the
        ' file is read at once in the Else branch.
        If Not String.IsNullOrEmpty(Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu) Then

            DialogoFoto = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente alterar essa imagem?", {"Sim", "Não"},
                                      {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                      Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, False, "", True, False)

            Tela_Pai.DChecker.Forcar_Carregar(True)

            AddHandler DialogoFoto.Dialogo_Concluido, Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)
                                                          B_Alterar_Foto.Focus()

                                                          If D.Botao_Selecionado = "Não" Then Exit Sub

                                                          Dim Erro_Foto As String = ""
                                                          ' An empty result with no error message means no
                                                          ' image was chosen, and the existing image is then
                                                          ' kept untouched.
                                                          Dim Nova_Imagem As String = Arquivos_Fotos.Le_Foto_JPG(2000, Erro_Foto, 1024, 768)

                                                          If Not Erro_Foto = "" Then
                                                              Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Erro_Foto, Nothing, Nothing, False, "",
                                                                             Tamanhos_Dialogo_Modal.Media, Nothing, B_Alterar_Foto, Nothing, "", TextAlignment.Center, False, True, False)
                                                              Exit Sub
                                                          ElseIf Nova_Imagem = "" Then
                                                              Exit Sub
                                                          End If

                                                          Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu = Nova_Imagem
                                                          ' Mudou_Foto is set only when the new value differs
                                                          ' from the image the screen was opened with, so
                                                          ' picking the original image again clears the flag.
                                                          Tela_Pai.Controlador.Mudou_Foto = (Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu <> Tela_Pai.Imagem_Fundo_Original)
                                                          Tela_Pai.DChecker.Envia_DirtyChanged(False)
                                                      End Sub

        Else
            ' The result is assigned even when reading fails, so an error can leave the row
            ' holding whatever Le_Foto_JPG returned.
            Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu = Arquivos_Fotos.Le_Foto_JPG(2000, Mensagem_Erro, 1024, 768)

            If Not Mensagem_Erro = "" Then
                Dim Dialogo As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "",
                                           Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, False, "", True, False)

                ' The error dialog's only follow-up is to return keyboard focus to the
                ' change-photo button.
                AddHandler Dialogo.Dialogo_Concluido, Sub() B_Alterar_Foto.Focus()

            Else

                If Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu <> Tela_Pai.Imagem_Fundo_Original Then

                    Tela_Pai.Controlador.Mudou_Foto = True
                    Tela_Pai.DChecker.Envia_DirtyChanged(False)

                Else
                    Tela_Pai.Controlador.Mudou_Foto = False
                    Tela_Pai.DChecker.Envia_DirtyChanged(False)
                End If
            End If
        End If

    End Sub
    Private Sub B_Apagar_Foto_Click() Handles B_Apagar_Foto.Click

        Dim Dialogo_Apagar As Dialogo

        ' Checks the displayed image control rather than the row field to decide whether there is
        ' anything to delete.
        If Imagem_Principal.Imagem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não existe foto gravada.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Foto, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dialogo_Apagar = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover esta imagem?",
                                     {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                     Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, False, "", True, False)

        Dialogo_Apagar.Name = "Apagar_Foto_Confirmacao"
        AddHandler Dialogo_Apagar.Dialogo_Concluido, Sub(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
                                                         B_Alterar_Foto.Focus()

                                                         If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                                                         ' Clearing to "" is how a removed image is stored.
                                                         ' If the screen opened with the same value, the
                                                         ' comparison below sets Mudou_Foto back to False.
                                                         Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu = ""

                                                         If Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu <> Tela_Pai.Imagem_Fundo_Original Then
                                                             Tela_Pai.Controlador.Mudou_Foto = True
                                                         Else
                                                             Tela_Pai.Controlador.Mudou_Foto = False
                                                         End If

                                                         ' The dirty checker is notified whichever way
                                                         ' Mudou_Foto ended up, so the screen's changed state
                                                         ' follows the latest comparison.
                                                         Tela_Pai.DChecker.Envia_DirtyChanged(False)
                                                     End Sub

    End Sub

    Private Sub B_Ajuda_Atualizacoes_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Atualizacoes.MouseUp

        ' A new popup is only built when none exists or the previous one reports Fechar_.
        If Popup_Ajuda_Atualizacoes Is Nothing OrElse Popup_Ajuda_Atualizacoes.Situacao = JaltaRioPopup_Situacao.Fechar_ Then
            Popup_Ajuda_Atualizacoes = New Ajuda_Atualizacoes

            Popup_Ajuda_Atualizacoes.Mostrar(Me, B_Ajuda_Atualizacoes, Nothing)
        End If
    End Sub
    Private Sub Controlar_Versao_Estado_Before_Checked(sender As Object, e As Before_Check_UnCheckedEventArgs) Handles Controlar_Versao_Estado.Before_Checked

        ' With no state on the row, the dialog's callback flags the state combobox on the general
        ' tab and moves the slider there. Execution then goes on to the multi-state check below.
        If String.IsNullOrEmpty(Tela_Pai.Controlador.Linha.UF) Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                           "O campo 'Estado' não está preenchido. Favor corrigir.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Media, Nothing, Nothing,
                           Sub()
                               Tela_Pai.UC_Geral.Combobox_Estados.Mensagem_Erro = "O campo 'Estado' não está preenchido. Favor corrigir."
                               Tela_Pai.Slider_Menu.Seleciona_UserControl(Of UC_Parametros_Filial_Geral)(Nothing, Tela_Pai.UC_Geral.Combobox_Estados)
                           End Sub, "", TextAlignment.Center, False, True, False)
            e.Cancelar = True
        End If

        ' Counts distinct UF values among Filiais rows with Ordem > 0. For example, branches in
        ' "SP", "SP" and "RJ" make two groups, so the count is 2 and the check is cancelled.
        If (From Filiais In Tela_Pai.Controlador.Contexto_Lista.Set(Of Filiais)()
            Where Filiais.Ordem > 0
            Group By Filiais.UF
            Into G_Fil = Group Select UF).Count > 1 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                           "Existem filiais em diferentes estados e, por esse motivo, essa opção não deve ser utilizada.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Media, Nothing, Check_Atualizacao_Autom, Nothing, "", TextAlignment.Center, False, True, False)
            ' Setting Cancelar keeps the checkbox unchecked, so per-state version control cannot
            ' be switched on while branches span several states.
            e.Cancelar = True
            Exit Sub
        End If

    End Sub

End Class
