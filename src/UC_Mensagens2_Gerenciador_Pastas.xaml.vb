' A user control for listing, creating, editing and removing message folders, bound to a message
' controller that is created on first use. The folder list loads once, when the control is first
' shown. Add and Edit put the controller's folder child into edit mode, OK saves and reloads, and
' changing the selection returns to a blank row outside edit mode. Removal takes two stages: after
' confirmation, a search for the folder's messages starts, and the controller's Pesquisa_Concluida
' event then deletes the folder or asks again.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo

Partial Public Class UC_Mensagens2_Gerenciador_Pastas

#Region " Variáveis Locais "
    ''' <summary>
    ''' Declared WithEvents so that Concluir_Apagar can handle Pesquisa_Concluida. It stays Nothing
    ''' until first read through Controlador_Mensagem, so always use the property.
    ''' </summary>
    Private WithEvents _Controlador_Mensagem As Classe_Mensagens
    Private ReadOnly Property Tela_Pai As UC_Mensagens2_Gerenciador
        Get
            ' Walks the logical tree on every access. Every dialog here is anchored on this
            ' parent's Tela_Raiz and Tela_Em_Si, so the control must sit inside a
            ' UC_Mensagens2_Gerenciador.
            Return JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Parent(Of UC_Mensagens2_Gerenciador)(Me, Nothing)
        End Get
    End Property
    Private ReadOnly Property Controlador_Mensagem As Classe_Mensagens
        Get
            If Me._Controlador_Mensagem Is Nothing Then
                Me._Controlador_Mensagem = New Classe_Mensagens
            End If
            Return Me._Controlador_Mensagem
        End Get
    End Property
#End Region

    Private Sub UC_Mensagens2_Gerenciador_Pastas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls for this instance, so if Loaded fires again
        ' the DataContext is not reset and the folders are not reloaded.
        Static _loaded_once_ As Boolean = False
        If _loaded_once_ Then Exit Sub
        _loaded_once_ = True

        ' Bindings in the markup, such as the edit state from Editando_Pasta, resolve against the
        ' controller.
        Me.DataContext = Me.Controlador_Mensagem

        Me.Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)
    End Sub

    Private Sub Button_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar.Click
        Me.Controlador_Mensagem.Controlador_Pastas.Nova_Linha()
        Me.Controlador_Mensagem.Editando_Pasta = True
        Me.Nome_PastaTextBox.Focus()
    End Sub
    Private Sub Button_Editar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar.Click
        If Me.ListBox_Pastas.SelectedItem Is Nothing Then
            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos uma pasta para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Editar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Passes a predicate that matches the selected item's Ordem, so the controller works on
        ' its own copy of that row instead of the list item.
        Me.Controlador_Mensagem.Controlador_Pastas.Acha1(Function(P As Funcionarios_Pastas_Mensagens) P.Ordem = CType(Me.ListBox_Pastas.SelectedItem, Funcionarios_Pastas_Mensagens).Ordem, Nothing, True)
        Me.Controlador_Mensagem.Editando_Pasta = True
    End Sub
    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click
        If Me.ListBox_Pastas.SelectedItem Is Nothing Then
            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos uma pasta para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Dlg_Apagar As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção",
                                      "Deseja realmente remover a pasta selecionada?",
                                      New String() {"Sim", "Não"},
                                      New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Apagar, False, "", True, False)
        ' Nothing is removed yet. The flow continues in Deleta_Pasta when the dialog closes.
        AddHandler Dlg_Apagar.Dialogo_Concluido, AddressOf Deleta_Pasta

    End Sub
    ''' <summary>
    ''' Runs on every Pesquisa_Concluida. In the removal flow it follows the message search started
    ''' in Deleta_Pasta, and it uses the still-selected folder.
    ''' </summary>
    Private Sub Concluir_Apagar() Handles _Controlador_Mensagem.Pesquisa_Concluida
        If Me.Controlador_Mensagem.Lista_Tem_Registros Then
            Dim Dlg_Apagar As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção",
                                          "A pasta selecionada possui mensagens. As mensagens serão enviadas para a Lixeira." & Chr(13) & Chr(10) & "Deseja continuar?",
                                          New String() {"Sim", "Não"},
                                          New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Apagar, False, "", True, False)
            AddHandler Dlg_Apagar.Dialogo_Concluido, AddressOf Deleta_Pasta_Com_Mensagens
        Else
            ' False is the flag used when the folder has no messages.
            Me.Controlador_Mensagem.Controlador_Pastas.Deletar_Linha(CType(Me.ListBox_Pastas.SelectedItem, Funcionarios_Pastas_Mensagens), False)
            Me.Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)
            ' After the last folder is removed, focus goes to Add.
            If Me.ListBox_Pastas.Items.Count = 0 Then Me.Button_Adicionar.Focus()
        End If

    End Sub
    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        ' This stays Nothing unless the failing field maps to a control, and then the dialog gets
        ' no focus target.
        Dim Componente_Foco As UIElement = Nothing
        Try
            Me.Controlador_Mensagem.Controlador_Pastas.Gravar_Linha()

            Me.Controlador_Mensagem.Editando_Pasta = False
            Me.Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)
            Me.Button_Adicionar.Focus()

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Only "Nome da Pasta" maps to a control. Other required fields still show their
            ' message.
            Select Case ex.Nome_Campo
                Case "Nome da Pasta"
                    Componente_Foco = Me.Nome_PastaTextBox
                    Me.Nome_PastaTextBox.Mensagem_Erro = ex.Message
            End Select
            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Componente_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    Private Sub ListBox_Pastas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Pastas.SelectionChanged
        ' A new selection drops any edit in progress. The user must press Edit to load the
        ' selected folder.
        Me.Controlador_Mensagem.Controlador_Pastas.Nova_Linha()
        Me.Controlador_Mensagem.Editando_Pasta = False
    End Sub
    Private Sub Deleta_Pasta(Dlg As Dialogo, ev As Dialogo_Concluido_EventArgs)
        ' Only "Não" cancels; any other button goes on.
        If Dlg.Botao_Selecionado = "Não" Then Exit Sub

        ' Searches the selected folder's messages for the current user. The search result reaches
        ' Concluir_Apagar through Pesquisa_Concluida.
        Me.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, CType(Me.ListBox_Pastas.SelectedItem, Funcionarios_Pastas_Mensagens).Nome, False)

        If Me.ListBox_Pastas.Items.Count = 0 Then Dlg.Retorno_Foco = Me.Button_Adicionar
    End Sub
    Private Sub Deleta_Pasta_Com_Mensagens(Dlg As Dialogo, e As Dialogo_Concluido_EventArgs)
        If Dlg.Botao_Selecionado = "Não" Then Exit Sub

        ' True is passed when the folder still holds messages, which the prompt says are sent to
        ' the Lixeira.
        Me.Controlador_Mensagem.Controlador_Pastas.Deletar_Linha(CType(Me.ListBox_Pastas.SelectedItem, Funcionarios_Pastas_Mensagens), True)
        Me.Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)

        ' When the list is empty, the dialog returns focus to Add.
        If Me.ListBox_Pastas.Items.Count = 0 Then Dlg.Retorno_Foco = Me.Button_Adicionar
    End Sub

End Class
