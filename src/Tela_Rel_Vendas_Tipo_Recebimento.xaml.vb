' Drives a form that gathers a filial, a caixa and a date range into _Controlador, which is the
' DataContext, and prints a report from them. Each magnifier click opens a search screen inside
' Tela_Raiz and animates this screen up to fit it. Closing that screen or picking an item shrinks
' it back to 310 by 480. The selected entity's values are copied into the controller. Printing is
' split in two: btnImprimir_Click validates, logs and starts Pesquisa_Vendas_Tipo, and the
' Pesquisa_Concluida handler prints the report and re-enables the button.
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Rel_Vendas_Tipo_Recebimento
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Holds the whole form state through Detalhe_Filial and Detalhe_Caixa. It is the binding
    ''' source for the XAML, and it raises Pesquisa_Concluida when a search finishes.
    ''' </summary>
    WithEvents _Controlador As New S9_Classes.Classe_Vendas_Tipo_Recebimento_Relatorio
    WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais)
    WithEvents _Busca_Basico_Caixas As Tela_Busca_Basicos(Of S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas)

    ''' <summary>
    ''' Duration passed to the shrink and fade animations in the close and select handlers. The grow
    ''' animations in the magnifier handlers use a literal 100 instead, so changing this does not
    ''' affect them.
    ''' </summary>
    Dim Tempo As Decimal = 100

    Sub New()
        ' Esta chamada é exigida pelo Window Designer.
        InitializeComponent()

        ' Set after InitializeComponent so that the controls exist before bindings resolve against
        ' the controller.
        Me.DataContext = _Controlador
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the filial search with the current filial text as the starting value, hosted in
        ' Tela_Raiz.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Caixa, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Text_Filial, False, False, CType(2, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, False, True, True, "")

        ' Finds the first direct child of Tela_Raiz whose runtime type is exactly the filial
        ' search screen type. A subclass would not match, and Nothing results when no such child
        ' exists.
        Dim Tela_Busca As Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais) = Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) CType(telas, UIElement)).Where(Function(telas) telas.GetType Is GetType(Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais))).Select(Function(telas) telas).FirstOrDefault

        ' When no search screen is found, no resize handlers are attached, and this screen keeps
        ' its current size.
        If Tela_Busca Is Nothing = False Then
            Dim OwnerWindow As Window = Janela_Responsavel
            Dim Target As FrameworkElement = Me
            ' Example: with top and bottom padding of 10 each this is 412, and with left and right
            ' padding of 40 and 10 the width below is 558.
            Dim TargetHeight As Decimal = 392 + (Tela_Busca.Padding.Top + Tela_Busca.Padding.Bottom)
            Dim TargetWidth As Decimal = 508 + (Tela_Busca.Padding.Right + Tela_Busca.Padding.Left)

            ' When the search screen leaves the tree, this screen animates back to Tela_Raiz's
            ' minimum height and width. The final sizes are pinned in the completion callbacks.
            AddHandler Tela_Busca.Unloaded,
                Sub()
                    Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
                    Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
                End Sub

            ' On load, both dimensions grow to the padded target values. Each completion callback
            ' fixes the final value on this screen and, for a host window, also sets the owner's
            ' size.
            AddHandler Tela_Busca.Loaded,
                Sub()
                    Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(TargetHeight), Nothing, 100, 0,
                        Sub()
                            Target.Height = CDbl(TargetHeight)
                            ' Only a JaltaRioJanela_Host owner is resized. Any other window keeps
                            ' its size.
                            If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                OwnerWindow.Width = CDbl(TargetWidth)
                            End If
                        End Sub, False)
                    Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(TargetWidth), Nothing, 100, 0,
                        Sub()
                            Target.Width = CDbl(TargetWidth)
                            If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                OwnerWindow.Height = CDbl(TargetHeight)
                            End If
                        End Sub, False)
                End Sub
        End If

    End Sub

    Private Sub Text_Caixa_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Caixa.Clicou_Lupa

        ' An empty filial text is written as key 0. Otherwise the text is converted with CInt, so
        ' a value like "12" becomes key 12.
        If String.IsNullOrEmpty(Text_Filial.Text) = False Then
            _Controlador.Detalhe_Filial.Valor_Chave = CInt(Text_Filial.Text)
        Else
            _Controlador.Detalhe_Filial.Valor_Chave = 0
        End If

        ' The caixa search needs a filial first. A Valor_Salvar of 0 puts an error on the filial
        ' field and shows a dialog that refocuses that field on close, and then the method stops
        ' before any search opens.
        If _Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Text_Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."

            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Filial' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Text_Filial.Focus(), "", TextAlignment.Center, False, True, False)

            Exit Sub
        End If

        Dim Filial_SELECIONADA As Integer = _Controlador.Detalhe_Filial.Valor_Salvar

        ' Opens the caixa search from the current caixa text. It is reached only when the filial
        ' check above has passed.
        _Controlador.Detalhe_Caixa.Selecionar(Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Dtp_De, Nothing, Text_Caixa.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Text_Caixa, False, False, CType(2, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")

        Dim Tela_Busca As Tela_Busca_Basicos(Of S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas) = Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) CType(telas, UIElement)).Where(Function(telas) telas.GetType Is GetType(Tela_Busca_Basicos(Of S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas))).Select(Function(telas) telas).FirstOrDefault

        If Tela_Busca Is Nothing = False Then
            Dim OwnerWindow As Window = Janela_Responsavel
            Dim Target As FrameworkElement = Me
            ' With a Padding of Thickness(10, 40, 10, 10), Top plus Bottom is 50, giving a height
            ' of 442. Left plus Right is 20, giving a width of 528.
            Dim TargetHeight As Decimal = 392 + (Tela_Busca.Padding.Top + Tela_Busca.Padding.Bottom)
            Dim TargetWidth As Decimal = 508 + (Tela_Busca.Padding.Right + Tela_Busca.Padding.Left)

            AddHandler Tela_Busca.Unloaded,
                Sub()
                    Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
                    Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
                End Sub

            AddHandler Tela_Busca.Loaded,
                Sub()
                    Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(TargetHeight), Nothing, 100, 0,
                        Sub()
                            Target.Height = CDbl(TargetHeight)
                            If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                OwnerWindow.Width = CDbl(TargetWidth)
                            End If
                        End Sub, False)
                    Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(TargetWidth), Nothing, 100, 0,
                        Sub()
                            Target.Width = CDbl(TargetWidth)
                            If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                OwnerWindow.Height = CDbl(TargetHeight)
                            End If
                        End Sub, False)
                End Sub
        End If

    End Sub

    ''' <summary>
    ''' Also called from the Ctrl+P shortcut, which is allowed only while the button is enabled. The
    ''' disabled state therefore stops a second request while one is running.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' After a successful search the button stays disabled here.
        ' _Controlador_Pesquisa_Concluida re-enables it after printing, and each catch branch
        ' re-enables it on failure.
        btnImprimir.IsEnabled = False

        Dim Mensagem_Erro As String = ""
        Dim Local_Erro As Object = Nothing

        Try
            Dim Descricao As String = "Imprimiu relatório"

            ' The log entry is written before the search, so attempts that fail validation are
            ' still recorded.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatórios_Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Vendas_Tipo_Recebimento, S9_Classe_Dados.Util.Log.Enum.Acao.Imprimiu, Descricao)

            ' Validation failures come back as typed exceptions that carry Nome_Campo. The catch
            ' blocks below map that name to the matching control.
            _Controlador.Pesquisar_Vendas_Tipo()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Marks the missing field and picks it as the element to focus when the dialog closes.
            ' For any other Nome_Campo, Mensagem_Erro stays empty and Local_Erro stays Nothing.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Local_Erro = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Local_Erro = Dtp_De
                    Dtp_De.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                Case "Data Final"
                    Local_Erro = Dtp_Ate
                    Dtp_Ate.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
            End Select

            Dim Dialogo_Erro As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Estilo:=Tamanhos_Dialogo_Modal.Medio, Elemento_Foco_Fechar:=Local_Erro)

            btnImprimir.IsEnabled = True
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            ' Access and end-date errors are marked on the filial, caixa or end-date control.
            ' Unmatched names leave Local_Erro as Nothing.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Local_Erro = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
                Case "Caixa Acesso"
                    Local_Erro = Text_Caixa
                    Text_Caixa.Mensagem_Erro = ex.Message
                Case "Data Fim"
                    Local_Erro = Dtp_Ate
                    Dtp_Ate.Mensagem_Erro = ex.Message
            End Select

            ' Taken from the exception for every Campo_Incorreto, matched or not, so the dialog
            ' always has text.
            Mensagem_Erro = ex.Message

            Dim Dialogo_Erro As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Estilo:=Tamanhos_Dialogo_Modal.Medio, Elemento_Foco_Fechar:=Local_Erro)

            btnImprimir.IsEnabled = True
        Catch ex As Exception
            ' Local_Erro is still Nothing here, because only the catch blocks above assign it.
            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Estilo:=Tamanhos_Dialogo_Modal.Medio, Elemento_Foco_Fechar:=Local_Erro)

            btnImprimir.IsEnabled = True
        End Try
    End Sub

    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela
        ' Fixed size that both search screens return to. It is also the size this screen animates
        ' down to.
        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        ' Shrinks this screen to the search screen's new minimum. Completion callbacks pin the
        ' final sizes and, only for a host window, resize the owner.
        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
            Sub()
                Target.Height = _Busca_Basico_Filiais.MinHeight
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Width = _Busca_Basico_Filiais.MinWidth
                End If
            End Sub, False)
        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
            Sub()
                ' Starts the search screen at full transparency and fades it in over Tempo once
                ' the width animation ends.
                _Busca_Basico_Filiais.Opacity = 0
                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                Target.Width = _Busca_Basico_Filiais.MinWidth
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Height = _Busca_Basico_Filiais.MinHeight
                End If
            End Sub, False)
    End Sub

    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade
        ' A Nothing list leaves the controller untouched, but the screen still shrinks below. Only
        ' the first entity is used: Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Nome to
        ' Valor_Detalhe. Desabilita_Buscas stays True while the three values are written.
        If Entidades_Selecionada Is Nothing = False Then
            _Controlador.Detalhe_Filial.Desabilita_Buscas = True
            _Controlador.Detalhe_Filial.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Filial.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Filial.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Filial.Desabilita_Buscas = False
        End If

        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        ' Same shrink and fade-in sequence as in _Busca_Basico_Filiais_Fechou_Janela.
        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
            Sub()
                Target.Height = _Busca_Basico_Filiais.MinHeight
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Width = _Busca_Basico_Filiais.MinWidth
                End If
            End Sub, False)
        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
            Sub()
                _Busca_Basico_Filiais.Opacity = 0
                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                Target.Width = _Busca_Basico_Filiais.MinWidth
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Height = _Busca_Basico_Filiais.MinHeight
                End If
            End Sub, False)
    End Sub

    Private Sub Tela_Rel_Vendas_Tipo_Recebimento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Starts as handled, and every branch that does not act resets it. Only Ctrl+P and Escape
        ' are consumed, and every other key, including a plain P, keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Key.P
                ' Checks the Control modifier at the time of the key press. If the button is
                ' disabled, the key is still consumed but nothing runs.
                If (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
                    If btnImprimir.IsEnabled = True Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes this screen through the control buttons.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Rel_Vendas_Tipo_Recebimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives per instance. Focus therefore moves to the
        ' filial field only on the first Loaded, even if this screen is loaded again later.
        Static Chamou_foco As Boolean = False

        If Chamou_foco = True Then
            Exit Sub
        Else
            Chamou_foco = True
        End If

        Me.Text_Filial.Focus()
    End Sub

    Private Sub _Busca_Basico_Caixas_Fechou_Janela() Handles _Busca_Basico_Caixas.Fechou_Janela
        ' Mirrors the filial close handler: the same 310 by 480 target, the same Tempo and the
        ' same fade-in, applied to the caixa search screen.
        _Busca_Basico_Caixas.MinHeight = 310
        _Busca_Basico_Caixas.MinWidth = 480

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Busca_Basico_Caixas.MinHeight), Nothing, CInt(Tempo), 0,
            Sub()
                Target.Height = _Busca_Basico_Caixas.MinHeight
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Width = _Busca_Basico_Caixas.MinWidth
                End If
            End Sub, False)
        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Busca_Basico_Caixas.MinWidth), Nothing, CInt(Tempo), 0,
            Sub()
                _Busca_Basico_Caixas.Opacity = 0
                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Caixas, CInt(Tempo), 0, Nothing, True)
                Target.Width = _Busca_Basico_Caixas.MinWidth
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Height = _Busca_Basico_Caixas.MinHeight
                End If
            End Sub, False)
    End Sub

    Private Sub _Busca_Basico_Caixas_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.Caixas)) Handles _Busca_Basico_Caixas.Selecionou_Entidade
        ' Same copy as for filiais. It writes Ordem, Codigo and Nome into Detalhe_Caixa while
        ' Desabilita_Buscas is raised, and it skips the copy when the list is Nothing.
        If Entidades_Selecionada Is Nothing = False Then
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = True
            _Controlador.Detalhe_Caixa.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Caixa.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Caixa.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = False
        End If

        _Busca_Basico_Caixas.MinHeight = 310
        _Busca_Basico_Caixas.MinWidth = 480

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Busca_Basico_Caixas.MinHeight), Nothing, CInt(Tempo), 0,
            Sub()
                Target.Height = _Busca_Basico_Caixas.MinHeight
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Width = _Busca_Basico_Caixas.MinWidth
                End If
            End Sub, False)
        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Busca_Basico_Caixas.MinWidth), Nothing, CInt(Tempo), 0,
            Sub()
                _Busca_Basico_Caixas.Opacity = 0
                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Caixas, CInt(Tempo), 0, Nothing, True)
                Target.Width = _Busca_Basico_Caixas.MinWidth
                If TypeOf OwnerWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                    OwnerWindow.Height = _Busca_Basico_Caixas.MinHeight
                End If
            End Sub, False)
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling preview event as handled stops double clicks on the control
        ' buttons from going further.
        e.Handled = True
    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        e.Handled = True

        ' Queues printing on this screen's dispatcher, so it runs after this handler returns, on
        ' the UI thread.
        Me.Dispatcher.BeginInvoke(
            Sub()
                ' Set before printing so that the report returns focus to the print button.
                S9_Classes.Relatorio.Retorno_Foco = btnImprimir

                _Controlador.Imprimir_Relatorio()

                ' This is the only re-enable on the success path started by btnImprimir_Click.
                btnImprimir.IsEnabled = True

            End Sub)
    End Sub

    Private Sub Dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Ate.Data_Selecionada_Changed
        ' Picking a new end date clears both the error and the attention text, but only when an
        ' error is showing.
        If String.IsNullOrEmpty(Dtp_Ate.Mensagem_Erro) = False Then
            Dtp_Ate.Mensagem_Erro = ""
            Dtp_Ate.Mensagem_Atencao = ""
        End If
    End Sub
End Class
