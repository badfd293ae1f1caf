' Handles the message screen's folder actions: moving selected messages between folders, switching
' the folder being browsed, deleting, emptying the trash and toggling the marked and read flags.
' Most actions follow the same sequence: create an Espera_Circular wait overlay, show it with
' Exibir_TelaAsync, await one Controlador operation, hide the overlay with Ocultar_TelaAsync, then
' move focus to a control. Most actions read the selection from Lista_Mensagens.SelectedItems cast
' to View_Mensagens. The Marcada flag of the logged-in user's message info keeps marked messages
' out of deletion, out of moves to the trash and out of every move made by Move_Selecionados. When
' Habilita_Corporate is False, moves are limited to the five basic folders of
' Pastas_Basicas_Mensagem.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Classe_Mensagens
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Partial Public Class EscritorioMensagensView
    Inherits JaltaRioTela_Acoplavel

#Region " Controle de Tela "

    ''' <summary>
    ''' Moves the selected messages to Pasta_Destino. The wait overlay is created before the trash
    ''' checks, so every early exit after the overlay appears must hide it again. Outside the trash,
    ''' every selected message is moved, marked or not.
    ''' </summary>
    Private Async Function Altera_Pasta(Pasta_Destino As String) As Task

        ' Without Habilita_Corporate, only the five basic folder names are valid destinations. Any
        ' other name shows the standard corporate message and leaves the selection untouched.
        If Ambiente.Seguranca.Habilita_Corporate = False _
            AndAlso {Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Meu_E_mail), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.A_enviar), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Enviado), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Lixeira), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Rascunho)}.Contains(Pasta_Destino) = False Then

            ' Não está desabilitando o botão
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, _
                           Nothing, _
                           Nothing, _
                           False, _
                           "", _
                           Tamanhos_Dialogo_Modal.Pequeno, _
                           Nothing, _
                           B_Atualizar, _
                           Nothing, _
                           "", _
                           TextAlignment.Center, _
                           False, _
                           True, _
                           False)

            Exit Function

        End If

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        ' Moving to the trash gets extra protection for marked messages. Other folders go straight
        ' to the unfiltered move below.
        If Pasta_Destino = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Lixeira) Then

            ' A single selection is checked directly. Zero or several selections fall to the else
            ' branch and are judged by Verifica_Qtde_Marcadas.
            If Lista_Mensagens.SelectedItems.Count = 1 Then

                If CType(Lista_Mensagens.SelectedItem, View_Mensagens).Informacoes_Mensagem_Usuario_Logado.Marcada Then

                    Dialogo_Modal.Mostrar("Atenção", "A mensagem está marcada e não será excluída.", Lista_Mensagens, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

                    ' The overlay is already visible at this point, so it has to be hidden before
                    ' leaving or it would stay over the screen.
                    Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

                    Exit Function

                End If

            Else

                ' An empty or whitespace result means nothing needs confirming. Any other text is
                ' shown to the user as the question.
                Dim Msg_Aviso As String = Controlador.Verifica_Qtde_Marcadas(Lista_Mensagens.SelectedItems.Cast(Of View_Mensagens))

                ' AndAlso keeps the dialog from opening when there is no warning. "Não" is both
                ' the default and the cancel answer: it aborts the whole move, while "Sim"
                ' continues with marked messages filtered out below.
                If String.IsNullOrWhiteSpace(Msg_Aviso) = False _
                AndAlso Dialogo_Modal.Mostrar("Atenção",
                                            Msg_Aviso,
                                            Lista_Mensagens, _
                                            {"Sim", "Não"},
                                            {"Estilo_Botao_Apagar", _
                                             "Estilo_Botao_Busca"},
                                            False,
                                            "Não",
                                            Tamanhos_Dialogo_Modal.Pequeno) = "Não" Then

                    Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

                    Exit Function

                End If

            End If

            ' Even after the user confirms, marked messages are excluded. With three selected and
            ' one marked, only two reach the trash.
            Await Controlador.Altera_Pasta_Mensagens((From AM As View_Mensagens In Lista_Mensagens.SelectedItems _
                                                      Where AM.Informacoes_Mensagem_Usuario_Logado.Marcada = False _
                                                      Select AM).ToObservableCollection, _
                                                     Pasta_Destino)

        Else

            ' No Marcada filter here, so marked messages move to non-trash folders like any other.
            Await Controlador.Altera_Pasta_Mensagens(Lista_Mensagens.SelectedItems.Cast(Of View_Mensagens), _
                                                     Pasta_Destino)

        End If

        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

        Seta_Foco_Mensagens()

    End Function

    ''' <summary>
    ''' Same move as Altera_Pasta, with two differences. All checks run before the wait overlay
    ''' exists, so early exits have nothing to hide. Marked messages are filtered out for every
    ''' destination, not only the trash.
    ''' </summary>
    Private Async Function Move_Selecionados(Pasta_Destino As String) As Task

        ' These two names are ignored as destinations: the call returns without any message or
        ' overlay.
        If Pasta_Destino = "Minhas Pastas" _
            OrElse Pasta_Destino = "Rascunhos" Then Exit Function

        If Ambiente.Seguranca.Habilita_Corporate = False _
            AndAlso {Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Meu_E_mail), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.A_enviar), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Enviado), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Lixeira), _
                     Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Rascunho)}.Contains(Pasta_Destino) = False Then

            ' Não está desabilitando o botão
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, _
                           Nothing, _
                           Nothing, _
                           False, _
                           "", _
                           Tamanhos_Dialogo_Modal.Pequeno, _
                           Nothing, _
                           B_Atualizar, _
                           Nothing, _
                           "", _
                           TextAlignment.Center, _
                           False, _
                           True, _
                           False)

            Exit Function

        End If

        If Pasta_Destino = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Lixeira) Then

            If Lista_Mensagens.SelectedItems.Count = 1 Then

                If CType(Lista_Mensagens.SelectedItem, View_Mensagens).Informacoes_Mensagem_Usuario_Logado.Marcada Then

                    Dialogo_Modal.Mostrar("Atenção", "A mensagem está marcada e não será excluída.", Lista_Mensagens, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

                    ' No overlay has been shown yet, so returning here needs no cleanup.
                    Exit Function

                End If

            Else

                Dim Msg_Aviso As String = Controlador.Verifica_Qtde_Marcadas(Lista_Mensagens.SelectedItems.Cast(Of View_Mensagens))

                If String.IsNullOrWhiteSpace(Msg_Aviso) = False _
                    AndAlso Dialogo_Modal.Mostrar("Atenção",
                                                Msg_Aviso,
                                                Lista_Mensagens, _
                                                {"Sim", "Não"},
                                                {"Estilo_Botao_Apagar", _
                                                 "Estilo_Botao_Busca"},
                                                False,
                                                "Não",
                                                Tamanhos_Dialogo_Modal.Pequeno) = "Não" Then

                    Exit Function

                End If

            End If

        End If

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        ' Because this filter applies to every destination, a selection made only of marked
        ' messages reaches the controller as an empty list.
        Dim Mensagens_Selecionadas As List(Of View_Mensagens) = Lista_Mensagens.SelectedItems.Cast(Of View_Mensagens) _
                                                                .Where(Function(AM) AM.Informacoes_Mensagem_Usuario_Logado.Marcada = False) _
                                                                .Select(Function(AM) AM) _
                                                                .ToList

        Await Controlador.Altera_Pasta_Mensagens(Mensagens_Selecionadas, Pasta_Destino)

        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

        Seta_Foco_Mensagens()

    End Function

    ''' <summary>
    ''' Switches the browsed folder and recolours TextBox_Descricacao to match it.
    ''' </summary>
    Private Async Function Troca_Pasta(Pasta As Pasta_Mensagem) As Task

        Dim Pasta_selecionada As Pasta_Mensagem = Pasta

        If Pasta_selecionada Is Nothing Then Exit Function

        ' Empty names and "Minhas Pastas" skip the reload, but they still reach the colouring
        ' block below.
        If Pasta_selecionada.Nome <> "" And Pasta_selecionada.Nome <> "Minhas Pastas" Then

            Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

            Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

            ' Limpa o Bind do cabeçalho, para suportar a troca de cadastro.
            ' Este é o lugar certo para este comando
            Controlador.Nova_Linha()

            ' Informa para o controlador aonde se quer pesquisar.
            Controlador.Pasta_Atual = Pasta_selecionada.Nome

            ' Nova_Linha and Pasta_Atual are set before this search so the results load against
            ' the newly chosen folder. The current user's Ordem is passed along with the folder
            ' name.
            Await Controlador.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Pasta_selecionada.Nome, "", False)

            Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

            Seta_Foco_Mensagens()

        End If

        ' Each basic folder name gets its own fixed background colour. A folder outside the five
        ' keeps whatever colour the previous folder set.
        With Pasta_selecionada

            If .Nome = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Meu_E_mail) Then
                TextBox_Descricacao.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFFF"), Color))
            End If
            If .Nome = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.A_enviar) Then
                TextBox_Descricacao.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#CCCCCC"), Color))
            End If
            If .Nome = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Enviado) Then
                TextBox_Descricacao.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFC3"), Color))
            End If
            If .Nome = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Lixeira) Then
                TextBox_Descricacao.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#D9FFEC"), Color))
            End If
            If .Nome = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Rascunho) Then
                TextBox_Descricacao.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#D6E4F8"), Color))
            End If

        End With

    End Function

    ''' <summary>
    ''' Deletes the given messages without asking for confirmation and silently skips marked ones. A
    ''' caller that wants a warning must ask before calling.
    ''' </summary>
    Private Async Function Exclui_Mensagens_Selecionadas(Mensagens As IEnumerable(Of View_Mensagens)) As Task

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        Await Controlador.Exclui_Mensagens(Mensagens _
                                           .Where(Function(AM) AM.Informacoes_Mensagem_Usuario_Logado.Marcada = False) _
                                           .Select(Function(AM) AM) _
                                           .ToObservableCollection)

        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

        Seta_Foco_Mensagens()

    End Function

    ''' <summary>
    ''' Only the trash-clearing call sits inside Try. A failure there becomes a dialog instead of
    ''' escaping this Async Sub handler.
    ''' </summary>
    Private Async Sub Esvaziar_Lixeira(sender As Object, e As RoutedEventArgs)

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        Dim Mnsg_Erro As String = ""

        ' Captured so the error dialog can return focus to the empty-trash button once it closes.
        Dim Controle_Foco As Control = B_Esvaziar_Lixeira

        Try

            Await Controlador.Limpa_Lixeira()

        Catch ex As Exception

            Mnsg_Erro = ex.Message

        End Try

        ' Hidden before any error dialog is shown, so the overlay goes away on both success and
        ' failure.
        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

        Tela_De_Espera = Nothing

        If String.IsNullOrEmpty(Mnsg_Erro) = False Then

            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           Mnsg_Erro, _
                           Nothing, _
                           Nothing, _
                           False, _
                           "", _
                           Tamanhos_Dialogo_Modal.Pequeno, _
                           Nothing, _
                           Controle_Foco, _
                           Nothing, _
                           "", _
                           TextAlignment.Center, _
                           False, _
                           True, _
                           False)

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Toggles the marked flag for the whole selection as one group. If any selected message is
    ''' unmarked, all of them get marked; only when every one is already marked are they all
    ''' unmarked.
    ''' </summary>
    Private Async Sub Marca_Desmarca_Tudo(sender As Object, e As RoutedEventArgs)

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        ' Copied into a new list so the set passed to the controller stays fixed across the
        ' awaits, even if the selection changes meanwhile.
        Dim Mensagens_Selecionadas As List(Of View_Mensagens) = New List(Of View_Mensagens)(Lista_Mensagens.SelectedItems.Cast(Of View_Mensagens))

        ' Example: three selected, two marked and one not, gives True and all three end marked.
        ' With all three marked it gives False and all are unmarked. An empty selection also gives
        ' False.
        Dim Marcar_Mensagens As Boolean = Mensagens_Selecionadas.Where(Function(MS) MS.Informacoes_Mensagem_Usuario_Logado.Marcada = False).Any

        Await Controlador.Alternar_Mensagens_Marcadas(Mensagens_Selecionadas, Marcar_Mensagens)

        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

        B_Atualizar.Focus()

    End Sub


    ''' <summary>
    ''' Applies the same group rule as Marca_Desmarca_Tudo to the read flag: a single unread message
    ''' makes the whole selection read.
    ''' </summary>
    Private Async Sub Marca_Desmarca_Lida(sender As Object, e As RoutedEventArgs)

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        Dim Mensagens_Selecionadas As List(Of View_Mensagens) = New List(Of View_Mensagens)(Lista_Mensagens.SelectedItems.Cast(Of View_Mensagens))

        ' Example: two selected, one read and one unread, gives True so both end read. Both
        ' already read gives False and both become unread.
        Dim Marcar_Mensagens_Lidas As Boolean = Mensagens_Selecionadas.Where(Function(MS) MS.Informacoes_Mensagem_Usuario_Logado.Lida = False).Any

        Await Controlador.Alternar_Mensagens_Lidas(Mensagens_Selecionadas, Marcar_Mensagens_Lidas)

        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 300, 0, True, False, Nothing)

        B_Atualizar.Focus()
    End Sub

    ''' <summary>
    ''' Sets the flag on a single message to the given value rather than toggling a group.
    ''' </summary>
    Private Async Function Marca_Desmarca_Mensagem(A_Mensagem As View_Mensagens, Marcar_Desmarcar As Boolean) As Task

        ' The flag is set on the view object before the controller call, so the list can show the
        ' new state while that call is still running.
        A_Mensagem.Informacoes_Mensagem_Usuario_Logado.Marcada = Marcar_Desmarcar

        Dim Tela_De_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Await Modulo_Animacoes.Exibir_TelaAsync(Tela_De_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, True, Nothing)

        Await Controlador.Alternar_Mensagem_Marcada(A_Mensagem, Marcar_Desmarcar)

        ' The overlay is hidden with a 100 duration here, where the other actions use 300.
        Await Modulo_Animacoes.Ocultar_TelaAsync(Tela_De_Espera, 100, 0, True, False, Nothing)

        Lista_Mensagens.Focus()

    End Function

End Class
