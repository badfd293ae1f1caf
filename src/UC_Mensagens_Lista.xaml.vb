' Code-behind for a WPF message list that lets the user select, read, mark, move and delete
' messages through the parent MessagesPanel's controller. Selecting a message loads it into the
' parent's editor and, if it is unread, starts a three-second countdown. When the countdown
' elapses, the message is marked read, the list is saved and the unread total of its folder is
' recomputed. Move and delete act on every selected message and then re-run the search of the
' current folder so the list refreshes. The selection handler and the timer callback share _Timer
' and _Versao_Selecao, which together decide whether a pending "mark as read" still applies.
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports System.Collections.ObjectModel
Imports JaltaRio_Funcoes

Public Class UC_Mensagens_Lista



    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so its handler must marshal
    ''' through the Dispatcher before touching the ListBox or the message objects.
    ''' </summary>
    Private WithEvents _Timer As Timer

    ''' <summary>
    ''' Incremented on every selection change, so a read callback queued for an earlier selection
    ''' can tell that it no longer applies.
    ''' </summary>
    Private _Versao_Selecao As Integer

    Public Sub New()
        Me.InitializeComponent()

        ' The 3000 ms interval is how long an unread message must stay selected before it counts
        ' as read; the timer runs only between such a selection and its first tick.
        _Timer = New Timer(3000)
        _Timer.Stop()

    End Sub

    Private Sub ContentControl_Marcada_MouseUp(sender As Object, e As MouseButtonEventArgs)
        Dim Mensagem As View_Mensagens

        If ListBox_Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
        Mensagem = CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens)

        If Not Mensagem Is Nothing Then

            Mensagem.Informacoes_Mensagem_Usuario_Logado.Marcada = Not Mensagem.Informacoes_Mensagem_Usuario_Logado.Marcada

            Tela_Pai.Controlador_Mensagem.Gravar_Lista_Sync()

        End If


    End Sub

    ''' <summary>
    ''' Both Checked and Unchecked land here, and each selected message's flag is flipped on its own
    ''' rather than set to the checkbox state: with one marked and one unmarked message selected,
    ''' the two simply swap.
    ''' </summary>
    Private Sub Control_Marcar_MouseUp(sender As Object, e As RoutedEventArgs) Handles Control_Marcar.Unchecked, Control_Marcar.Checked
        Dim Mensagem As View_Mensagens

        ' With nothing selected, a warning is shown and nothing is saved.
        If ListBox_Lista_Mensagens.SelectedItems Is Nothing OrElse ListBox_Lista_Mensagens.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos uma mensagem para marcar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        For Each Mensagem In ListBox_Lista_Mensagens.SelectedItems
            Mensagem.Informacoes_Mensagem_Usuario_Logado.Marcada = Not Mensagem.Informacoes_Mensagem_Usuario_Logado.Marcada
        Next

        Tela_Pai.Controlador_Mensagem.Gravar_Lista_Sync()
    End Sub

    ''' <summary>
    ''' The parent is searched for in the logical tree on every read and is not cached, so this
    ''' control only works while it sits under a MessagesPanel.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As MessagesPanel
        Get
            Return Arvore_Logica.Localiza_Logical_Parent(Of MessagesPanel)(Me, Nothing)
        End Get
    End Property

    Private Sub ListBox_Lista_Mensagens_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Lista_Mensagens.MouseDoubleClick

        If ListBox_Lista_Mensagens.SelectedItem IsNot Nothing Then

            If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then

                Tela_Pai.Carrega_Item_Edicao_Desacoplado(CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens))

            End If

        End If

    End Sub

    Private Sub ListBox_Lista_Mensagens_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Lista_Mensagens.SelectionChanged
        Dim Mensagem As View_Mensagens

        ' Stopping the timer and bumping the version happen before the null check, so a pending
        ' read from the previous selection is cancelled even when the selection is cleared.
        _Timer.Stop()
        _Versao_Selecao += 1

        If ListBox_Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub


        'CARREGO OS DADOS DA TELA DE EDIÇÃO
        Tela_Pai.Carrega_Item_Edicao(CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens))


        Mensagem = CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens)

        ' Messages already read get no countdown.
        If Mensagem.Informacoes_Mensagem_Usuario_Logado.Lida Then Exit Sub

        ' Start begins a fresh three-second wait from this selection.
        _Timer.Start()
        Exit Sub

    End Sub

    Private Sub Mover_Para_Click(sender As Object, e As RoutedEventArgs)
        Dim Pasta As String
        Dim MsgS As ObservableCollection(Of View_Mensagens)


        If ListBox_Lista_Mensagens.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos uma mensagem para mover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If


        ' This is a late-bound call: the menu item's Header must expose a Nome property, or the
        ' call fails at run time.
        Pasta = e.OriginalSource.Header.Nome


        If Pasta Is Nothing Then Exit Sub
        If Pasta.Trim.Length = 0 Then Exit Sub

        If ListBox_Lista_Mensagens.SelectedItems IsNot Nothing AndAlso ListBox_Lista_Mensagens.SelectedItems.Count > 0 Then

            ' The selection is copied into a new collection before the move, because the search
            ' that follows repopulates the list and can change SelectedItems.
            MsgS = Observable.ToObservableCollection(Of View_Mensagens)(ListBox_Lista_Mensagens.SelectedItems)

            Tela_Pai.Controlador_Mensagem.Altera_Pasta_Mensagens(MsgS, Pasta)

            ' Re-running the search on the current folder makes the moved messages drop out of the
            ' list that is shown.
            Tela_Pai.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Tela_Pai.Controlador_Mensagem.Pasta_Atual, False)
        Else

            Tela_Pai.Controlador_Mensagem.Altera_Pasta_Mensagem(CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens), Pasta)

            Tela_Pai.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Tela_Pai.Controlador_Mensagem.Pasta_Atual, False)

        End If

    End Sub

    Private Sub Button_Apagar_Mensagem_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar_Mensagem.Click
        Dim Dialogo_Temp As Dialogo

        If ListBox_Lista_Mensagens.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos uma mensagem para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Only the confirmation dialog is built here; the actual removal runs later in the
        ' Dialogo_Concluido handler, which reads the selection as it is at that moment.
        Dialogo_Temp = New Dialogo _
            (
            Tela_Pai.Tela_Raiz,
            Tela_Pai.Tela_Em_Si,
            "Atenção",
            "Deseja realmente apagar a(s) mensagem(ns) selecionada(s)?",
            {"Sim", "Não"},
            {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "",
            Tamanhos_Dialogo_Modal.Padrao, Nothing,
            Button_Apagar_Mensagem, False, "", True, False
            )


        AddHandler Dialogo_Temp.Dialogo_Concluido, Sub(Dlg, de)
                       Dim Msg As ObservableCollection(Of View_Mensagens)
                       Dim Msg2 As View_Mensagens


                       ' Only the "Não" button cancels; any other value returned by the dialog
                       ' goes on to remove the messages.
                       If Dlg.Botao_Selecionado = "Não" Then Exit Sub

                       If ListBox_Lista_Mensagens.SelectedItems IsNot Nothing AndAlso ListBox_Lista_Mensagens.SelectedItems.Count > 0 Then

                           Msg = Observable.ToObservableCollection(Of View_Mensagens)(ListBox_Lista_Mensagens.SelectedItems)

                           ' Inside the "Lixeira" folder the messages are removed with
                           ' Exclui_Mensagens; in any other folder they are only moved into
                           ' "Lixeira".
                           If Tela_Pai.Controlador_Mensagem.Pasta_Atual = "Lixeira" Then
                               Tela_Pai.Controlador_Mensagem.Exclui_Mensagens(Msg)
                           Else
                               Tela_Pai.Controlador_Mensagem.Altera_Pasta_Mensagens(Msg, "Lixeira")
                           End If

                           Tela_Pai.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Tela_Pai.Controlador_Mensagem.Pasta_Atual, False)

                       Else
                           Msg2 = CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens)

                           If Tela_Pai.Controlador_Mensagem.Pasta_Atual = "Lixeira" Then
                               Tela_Pai.Controlador_Mensagem.Exclui_Mensagem(Msg2)
                           Else
                               Tela_Pai.Controlador_Mensagem.Altera_Pasta_Mensagem(Msg2, "Lixeira")
                           End If

                           Tela_Pai.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Tela_Pai.Controlador_Mensagem.Pasta_Atual, False)

                       End If


                   End Sub


    End Sub

    ''' <summary>
    ''' Paging state is kept by the controller; this control only forwards the clicks.
    ''' </summary>
    Public Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click
        Tela_Pai.Controlador_Mensagem.Proxima_Pagina(False)
    End Sub

    Public Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click
        Tela_Pai.Controlador_Mensagem.Pagina_Anterior()
    End Sub

    Private Sub Button_Nova_Mensagem_Click(sender As Object, e As RoutedEventArgs) Handles Button_Nova_Mensagem.Click
        Tela_Pai.Button_Nova_Mensagem_Click(sender, e)
    End Sub

    Private Sub _Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _Timer.Elapsed

        ' Stopping the timer at once turns it into a one-shot countdown for each selection.
        _Timer.Stop()

        ' The version is captured on the timer thread so the UI-thread callback can check whether
        ' the selection changed in the meantime.
        Dim Versao As Integer = _Versao_Selecao

        ' For example, if message A is selected at version 5 and the tick captures 5, but the user
        ' picks B (version 6) before this queued callback runs, the callback sees 5 <> 6 and
        ' leaves A unread.
        Me.Dispatcher.BeginInvoke(Sub()
                                      Dim Pasta_Temp As Funcionarios_Pastas_Mensagens
                                      Dim Mensagem As View_Mensagens

                                      ' A newer selection owns the countdown; this callback is stale.
                                      If Versao <> _Versao_Selecao OrElse _Timer.Enabled Then Exit Sub

                                      If ListBox_Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub

                                      Mensagem = CType(ListBox_Lista_Mensagens.SelectedItem, View_Mensagens)
                                      ' The read flag is set on the selected object first, and the
                                      ' whole list is then saved through the controller.
                                      Mensagem.Informacoes_Mensagem_Usuario_Logado.Lida = True
                                      Tela_Pai.Controlador_Mensagem.Gravar_Lista_Sync()

                                      ' The folder is matched by name against the message's Pasta,
                                      ' and its Total is replaced with a fresh unread count from
                                      ' the controller instead of being decremented.
                                      Pasta_Temp = Tela_Pai.Controlador_Mensagem.Lista_Pastas.Where(Function(Pasta_Temp1) Pasta_Temp1.Nome = Mensagem.Informacoes_Mensagem_Usuario_Logado.Pasta).FirstOrDefault

                                      Pasta_Temp.Total = Tela_Pai.Controlador_Mensagem.Buscar_Contagem_Nao_Lidas(Pasta_Temp.Nome)

                                  End Sub)
    End Sub

End Class
