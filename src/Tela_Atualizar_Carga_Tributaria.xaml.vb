' A screen that updates tax-burden data and corrects products or services that lack an NCM or NBS
' code, with all data and work held in a Classe_Carga_Tributaria controller that is also the
' bindings' DataContext. The execute button and F4 run the controller's update. The "configurações
' padrões" menu first asks for confirmation and then reloads either the NCM or the NBS correction
' list. The combo item's Tag decides which: "2" means NCM, anything else means NBS. The user fixes
' a row by picking a code in a popup registration screen, which writes into that row's
' association. Saving applies all changes and clears the active list.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes.OpenXml_Document_Helper

Public Class Tela_Atualizar_Carga_Tributaria
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The same instance is assigned to DataContext in New, so bindings keep pointing at it even if
    ''' this property is later given another object.
    ''' </summary>
    Public Property Controlador As New Classe_Carga_Tributaria

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub

#Region "Carga Tributaria"

    ''' <summary>
    ''' There is no Await here, so this runs synchronously: the completion dialog appears only after
    ''' Atualizar_NCM has returned.
    ''' </summary>
    Private Async Sub Executar()
        Controlador.Atualizar_NCM()
        B_Executar.Focus()
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Processo de atualização concluído.", , , False, "", 1, Nothing, B_Executar)
    End Sub

    Private Async Sub Atualizar_Mensagens()
        ' Requires a selected combo item. The Tag is compared as the string "2", and that branch
        ' drives the NCM grid; any other value drives the NBS grid.
        If ComboBox_Opcoes.SelectedItem.Tag = "2" Then
            ' Clearing before the fill means the grid shows only what this call's query adds, not
            ' results stacked from earlier runs.
            Controlador.Lista_Corrigir_NCM.Clear()
            Controlador.Pega_Produtos_sem_NCM()
            DataGrid_Corrigir.ItemsSource = Controlador.Lista_Corrigir_NCM
        Else
            Controlador.Lista_Corrigir_NBS.Clear()
            Controlador.Pega_Produtos_sem_NBS()
            DataGrid_Corrigir_NBS.ItemsSource = Controlador.Lista_Corrigir_NBS
        End If

    End Sub

    Private Sub Menu_Opcoes_Clientes_Click(sender As Object, e As RoutedEventArgs)
        ' Chama as telas e tarefas de Menus
        Select Case S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource).ToUpper
            Case "MENU_IMPORTAR_CARGA_TRIBUTARIA"
                Dim UC = New UC_ProdServ_Importar_Carga_Tributaria
                Modulo_Animacoes.Exibir_Tela(UC, Tela_Raiz, Tela_Em_Si, , 300)
            Case "MENU_CONFIGURACOES_PADROES"
                ' The dialog does not return the answer here. Sub exits at once, and the choice
                ' arrives later through Dialogo_Concluido, handled by OnUpdateDialogConcluded.
                ' "Não" is the default button.
                Dim d As S9_Funcoes.Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "O sistema será atualizado para atender aos requisitos da Lei 12.741/2012. Esse processo poderá levar alguns minutos. " &
                           "Essa alteração é necessária para que o sistema exiba o valor aproximado dos impostos nos documentos fiscais para venda ao consumidor final. Deseja continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Tamanho_2, , B_Executar)
                AddHandler d.Dialogo_Concluido, AddressOf OnUpdateDialogConcluded
            Case "MENU_EXPORTAR_EXCEL"
                ' SelectedValue is cast to the Opcoes enum. The two update options are refused,
                ' and every other option falls through to the export.
                Dim CFOP = CType(ComboBox_Opcoes.SelectedValue, Classe_Carga_Tributaria.Opcoes)
                If (CFOP = Classe_Carga_Tributaria.Opcoes.Atualizar_Servicos) Or (CFOP = Classe_Carga_Tributaria.Opcoes.Atualizar_Produtos) Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Exportação não permitida para essa opção", , , False, "", 1, Nothing, B_Gravar)
                    Exit Sub
                End If
                Dim Nome_Imagem As String = ""

                'Permite o usuário definir o local e o nome do arquivo
                Dim H = New Global.System.Windows.Forms.SaveFileDialog
                H.InitialDirectory = Ambiente.Sistema.StartUpPath
                ' FileName is pre-filled with a full path in the startup folder, so the dialog
                ' opens on "Carga Tributaria.xls" there.
                H.FileName = Ambiente.Sistema.StartUpPath & "\Carga Tributaria.xls"
                H.Filter = "XLS (*.xls) | *.xls"
                If H.ShowDialog = Global.System.Windows.Forms.DialogResult.OK Then
                    ' Even after OK, an empty name is skipped, so no document is created without a
                    ' path.
                    If String.IsNullOrEmpty(H.FileName) = False Then
                        Nome_Imagem = H.FileName
                        Dim OpenXml_Document As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = Nothing
                        Try
                            OpenXml_Document = JaltaRio_Funcoes.OpenXml_Document_Helper.Criar_SpreadSheet(Nome_Imagem)
                            ' Only Lista_Corrigir_NCM is written, under the sheet title "Produtos
                            ' sem NCM", whichever non-blocked option is selected.
                            DataGrid_Corrigir.Prepara_Dados_Exportacao(OpenXml_Document, Controlador.Lista_Corrigir_NCM, "Produtos sem NCM")

                            ' The workbook is saved before Close, so the package is written to the
                            ' chosen file with the grid data.
                            OpenXml_Document.WorkbookPart.Workbook.Save()
                            OpenXml_Document.Close()
                        Catch ex As Exception
                            ' On any failure the partially built document is disposed so the file
                            ' is released, and the exception text is shown to the user.
                            If OpenXml_Document IsNot Nothing Then OpenXml_Document.Dispose()
                            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False, "", 1, Nothing, Menu_Opcoes_Clientes)
                        End Try
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Both the NCM and the NBS save buttons share this handler; Gravar picks the list by the combo
    ''' Tag.
    ''' </summary>
    Private Sub B_Gravar_Click() Handles B_Gravar.Click, B_Gravar_NBS.Click
        Gravar()
    End Sub

    Private Async Sub Gravar()
        ' Changes are applied before the list is cleared. Reversing the order would leave nothing
        ' for Aplicar_Alteracoes to read if it works from these lists.
        Controlador.Aplicar_Alteracoes()
        If ComboBox_Opcoes.SelectedItem.Tag = "2" Then
            Controlador.Lista_Corrigir_NCM.Clear()
        Else
            Controlador.Lista_Corrigir_NBS.Clear()
        End If
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Serviços atualizados com sucesso.", , , False, "", 1, Nothing, B_Gravar)
    End Sub

#End Region

    Private Sub B_Executar_Click() Handles B_Executar.Click
        Executar()
    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        ' Resets the option, hides the messages list and clears the controller's properties in one
        ' step.
        ComboBox_Opcoes.SelectedIndex = 0
        ListBox_Mensagens.Visibility = Visibility.Collapsed
        Controlador.Limpar_Propriedades()
    End Sub

#Region " Atalhos "

    Private Sub Tela_Atualizar_Carga_Tributaria_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and undone in Case Else. As a result, F4 and F5 are consumed even
        ' when their button is disabled, and all other keys pass through.
        e.Handled = True
        Select Case e.Key
            Case Key.F4
                ' The shortcut honours the button's enabled state, so F4 cannot run what the
                ' disabled button would refuse.
                If B_Executar.IsEnabled = True Then
                    B_Executar.Focus()
                    B_Executar_Click()
                End If
            Case Key.F5
                If B_Limpar.IsEnabled = True Then
                    B_Limpar.Focus()
                    B_Limpar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

    Private Sub Tela_Atualizar_Carga_Tributaria_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Moves keyboard focus to the next focusable element when the screen loads, so the user
        ' can type or press shortcuts at once.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub OnUpdateDialogConcluded(d As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
        ' Any answer other than exactly "Não", including "Sim", goes on to reload the lists.
        If d.Botao_Selecionado = "Não" Then Exit Sub
        Atualizar_Mensagens()
    End Sub

    Private Sub Adicionar_NCM(sender As Object, e As RoutedEventArgs)
        Dim D As Prod_Serv_NCMDetalhe
        ' The row is captured at click time and needs a selected item. The later callback writes
        ' to this row even if the grid selection changes while the popup is open.
        D = DataGrid_Corrigir.SelectedItem


        Dim Espera As New Espera_Cinza
        Dim Tela_Cadastro_NCM As Tela_Cadastro_Basicos(Of NCM) = New Tela_Cadastro_Basicos(Of NCM)("NCM", New UC_Cadastro_NCM, 99999999, , , , , , , 8)

        Tela_Cadastro_NCM.Configurar_Popup()
        Modulo_Animacoes.Exibir_Tela(Tela_Cadastro_NCM, Tela_Raiz, Tela_Em_Si)
        ' The handler is attached after the popup is shown. When an NCM is picked, the popup is
        ' hidden, and only in Ocultar_Tela's completion callback are the three values written into
        ' the captured row.
        AddHandler Tela_Cadastro_NCM.Selecionou_Entidade, Sub(Entidade_Selecionada As NCM)
                                                              Ocultar_Tela(Tela_Cadastro_NCM, 300, , , Sub()
                                                                                                      ' Desabilita_Buscas is True only while the three values
                                                                                                      ' are set. Keep any new field write between this
                                                                                                      ' line and the reset to False.
                                                                                                      D.Associacao_NCM.Desabilita_Buscas = True
                                                                                                      ' Ordem is the stored value, Codigo the visible key
                                                                                                      ' and Nome the descriptive text; for example,
                                                                                                      ' picking an NCM writes its Ordem, its Codigo and
                                                                                                      ' its Nome into those three fields.
                                                                                                      D.Associacao_NCM.Valor_Salvar = Entidade_Selecionada.Ordem
                                                                                                      D.Associacao_NCM.Valor_Chave = Entidade_Selecionada.Codigo
                                                                                                      D.Associacao_NCM.Valor_Detalhe = Entidade_Selecionada.Nome
                                                                                                      D.Associacao_NCM.Desabilita_Buscas = False
                                                                                                  End Sub)

                                                          End Sub
    End Sub


    ''' <summary>
    ''' Mirrors Adicionar_NCM for services: reads the NBS grid's selected row and opens an NBS
    ''' registration popup.
    ''' </summary>
    Private Sub Adicionar_NBS(sender As Object, e As RoutedEventArgs)
        Dim D As Prod_Serv_NCMDetalhe
        D = DataGrid_Corrigir_NBS.SelectedItem
        Dim Espera As New Espera_Cinza
        Dim Tela_Cadastro_NBS As Tela_Cadastro_Basicos(Of NBS) = New Tela_Cadastro_Basicos(Of NBS)("NBS", New UC_Cadastro_NBS, 999999999, , , , , , , 9)
        Tela_Cadastro_NBS.Configurar_Popup()
        Modulo_Animacoes.Exibir_Tela(Tela_Cadastro_NBS, Tela_Raiz, Tela_Em_Si)
        'Adicionar eventos de retorno
        AddHandler Tela_Cadastro_NBS.Selecionou_Entidade, Sub(Entidade_Selecionada As NBS)
                                                              Ocultar_Tela(Tela_Cadastro_NBS, 300, , , Sub()
                                                                                                      ' Same guard as the NCM path: searches stay disabled
                                                                                                      ' while Valor_Salvar, Valor_Chave and Valor_Detalhe
                                                                                                      ' are set, then are turned back on.
                                                                                                      D.Associacao_NBS.Desabilita_Buscas = True
                                                                                                      D.Associacao_NBS.Valor_Salvar = Entidade_Selecionada.Ordem
                                                                                                      D.Associacao_NBS.Valor_Chave = Entidade_Selecionada.Codigo
                                                                                                      D.Associacao_NBS.Valor_Detalhe = Entidade_Selecionada.Nome
                                                                                                      D.Associacao_NBS.Desabilita_Buscas = False
                                                                                                  End Sub)

                                                          End Sub
    End Sub
End Class
