' Manages a list of message folders on screen: adding, editing, saving and deleting entries. All
' data work goes through the Controlador_Pastas of one lazily created Classe_Mensagens, which is
' also the DataContext, and its Editando_Pasta flag switches the form between browsing and
' editing. Loading fills the list once. Add and Edit enter edit mode, OK saves, leaves edit mode
' and reloads the list, and changing the selection resets the row and leaves edit mode. Both close
' paths call Ocultar_Tela and raise Fechou_Tela from its callback.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports JaltaRioControls

Public Class UC_Escritorio_Mensagem_Configuracao_Pastas
    ''' <summary>
    ''' Raised only from the callback passed to Ocultar_Tela by the header close and the back
    ''' button.
    ''' </summary>
    Public Event Fechou_Tela()

#Region "Objetos"
    Private WithEvents _Controlador_Mensagem As Classe_Mensagens
    Private ReadOnly Property Controlador_Mensagem As Classe_Mensagens
        Get
            ' Created on first access, so the DataContext and every handler share one controller
            ' instance.
            If _Controlador_Mensagem Is Nothing Then _Controlador_Mensagem = New Classe_Mensagens
            Return _Controlador_Mensagem
        End Get
    End Property
#End Region

#Region "Eventos"
    Private Sub UC_Escritorio_Mensagem_Configuracao_Pastas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front, and Case Else clears the flag so that every key other than
        ' Escape still reaches other handlers; Escape does nothing while the back button is
        ' disabled.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If Btn_Voltar.IsEnabled Then Btn_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Mensagens2_Gerenciador_Pastas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives per instance, so repeated Loaded events do
        ' not rebind or search again.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

        ' Set before the first search so the bindings already point at the controller that the
        ' search fills.
        DataContext = Controlador_Mensagem

        Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)

        Button_Adicionar.Focus()
    End Sub

    Private Sub Button_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar.Click
        Controlador_Mensagem.Controlador_Pastas.Nova_Linha()

        Controlador_Mensagem.Editando_Pasta = True

        Nome_PastaTextBox.Focus()
    End Sub

    Private Sub Button_Editar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar.Click
        If ListBox_Pastas.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma pasta para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Button_Editar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' With several folders selected, SelectedItem alone would pick one silently, so editing
        ' requires exactly one.
        If ListBox_Pastas.SelectedItems.Count <> 1 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione apenas uma pasta para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Button_Editar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        With Controlador_Mensagem.Controlador_Pastas
            ' Looks up the entry whose Ordem equals the selected item's Ordem, using Ordem as the
            ' key that identifies the folder.
            .Acha1(Function(P As Funcionarios_Pastas_Mensagens) P.Ordem = CType(ListBox_Pastas.SelectedItem, Funcionarios_Pastas_Mensagens).Ordem, Nothing, True)
        End With

        Controlador_Mensagem.Editando_Pasta = True
    End Sub

    Private Sub Button_Apagar_Click() Handles Button_Apagar.Click
        If ListBox_Pastas.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma pasta para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Button_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Dialogo_Apagar As Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente remover a pasta selecionada?", New String(1) {"Sim", "Não"}, New String(1) {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Button_Apagar, False, "", True, False)
        ' Runs after the dialog closes, and any answer other than "Não" proceeds; only the first
        ' selected folder is deleted, even if several are selected.
        AddHandler Dialogo_Apagar.Dialogo_Concluido, Async Sub(Dlg As Dialogo, e As Dialogo_Concluido_EventArgs)
                                                         If Dlg.Botao_Selecionado = "Não" Then Exit Sub
                                                         Await Apagar_Pasta(ListBox_Pastas.SelectedItems.Cast(Of Funcionarios_Pastas_Mensagens).First)
                                                         ' After the deletion and the refresh, focus returns
                                                         ' to Add when the list has no records left.
                                                         If Not Controlador_Mensagem.Controlador_Pastas.Lista_Tem_Registros Then Button_Adicionar.Focus()
                                                     End Sub
    End Sub

    Private Async Function Apagar_Pasta(Pasta As Funcionarios_Pastas_Mensagens) As Task
        ' The delete and the list refresh run off the UI thread. The caller awaits the returned
        ' task.
        Await Task.Factory.StartNew(Sub()
                                        ' Deletion comes before the search so the reloaded list no
                                        ' longer contains the folder.
                                        Controlador_Mensagem.Controlador_Pastas.Deletar_Linha(Pasta, True)
                                        Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)
                                    End Sub)
    End Function

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        Dim _Mensagem As String = ""
        ' Focus falls back to Add unless a validation error names the folder-name field.
        Dim _Controle_Foco As UIElement = Button_Adicionar
        Try
            Controlador_Mensagem.Controlador_Pastas.Gravar_Linha()
            Controlador_Mensagem.Editando_Pasta = False
            Controlador_Mensagem.Controlador_Pastas.Pesquisar_Pasta_Mensagem(True)
            Button_Adicionar.Focus()
            ' Exit Sub skips the dialog below on success, so that dialog shows only caught errors.
            Exit Sub
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            _Mensagem = Ex.Message
            If Ex.Nome_Campo = "Nome da Pasta" Then
                _Controle_Foco = Nome_PastaTextBox
                Nome_PastaTextBox.Mensagem_Erro = _Mensagem
            End If
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            _Mensagem = Ex.Message
            If Ex.Nome_Campo = "Nome da Pasta" Then
                _Controle_Foco = Nome_PastaTextBox
                Nome_PastaTextBox.Mensagem_Erro = _Mensagem
            End If
        Catch Ex As S9_Excecao.Excecoes.Validacao.Tamanho_String_Maior_Que_Permitido
            _Mensagem = Ex.Message
            ' This exception exposes the field as Campo, not Nome_Campo, so the comparison differs
            ' from the two cases above.
            If Ex.Campo = "Nome da Pasta" Then
                _Controle_Foco = Nome_PastaTextBox
                Nome_PastaTextBox.Mensagem_Erro = _Mensagem
            End If
        Catch Ex As Exception
            _Mensagem = Ex.Message
        End Try
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, _Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub ListBox_Pastas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Pastas.SelectionChanged
        ' Any selection change, including one caused by reloading the list, resets the
        ' controller's row and leaves edit mode, so an edit in progress is not carried over to
        ' another folder.
        Controlador_Mensagem.Controlador_Pastas.Nova_Linha()
        Controlador_Mensagem.Editando_Pasta = False
    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Cancels the header's own close so that Ocultar_Tela handles the hide the same way as the
        ' back button.
        e.Cancelar = True
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Btn_Voltar_Click() Handles Btn_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub
#End Region

End Class
