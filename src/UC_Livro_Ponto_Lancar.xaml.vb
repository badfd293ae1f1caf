' Lets a user record clock-in and clock-out times for an employee, with all data held by
' Tela_Pai.Controlador_Lancar and its current Linha. Function keys F4 to F11 fill empty time slots
' through Valida_Data, and B_Gravar's Valida_Gravacao event sets the password, looks up the
' employee and writes the line. A DirtyChecker watches Grid_Conteudo_Horarios and turns B_Gravar
' on or off. It is created in Loaded and reloaded after each save and after each valid employee
' code. Tela_Pai must be assigned before the control loads, since every handler reads it. Its
' Obrigar_Ponto flag changes how clearing, saving and exiting behave.
Imports S9_DirtyChecker
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls


Public Class UC_Livro_Ponto_Lancar
    ''' <summary>
    ''' A new search screen is assigned on each magnifier click; WithEvents wires Terminou_Pesquisa
    ''' to whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Funcionarios, Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)


    ''' <summary>
    ''' Parent screen that supplies the controller, the Obrigar_Ponto flag and the roots used by
    ''' every dialog shown here.
    ''' </summary>
    Private _Tela_Pai As Tela_Livro_Ponto
    Public Property Tela_Pai As Tela_Livro_Ponto
        Set(ByVal value As Tela_Livro_Ponto)
            _Tela_Pai = value
        End Set
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Created only once, in Loaded, so the handlers that call it rely on Loaded having run first.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' B_Gravar mirrors the checker's Dirty flag, so saving is possible only while the checker
    ''' reports a change.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub


    ''' <summary>
    ''' Starts a new line through the controller, passing the inverse of Obrigar_Ponto, then resets
    ''' the date to the server date.
    ''' </summary>
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        'Só limpa o password se esta habilitado a digitacao do ponto.. se não fica atrapalhando os dados

        Tela_Pai.Controlador_Lancar.Nova_Linha(Not Tela_Pai.Obrigar_Ponto)
        If Not Tela_Pai.Obrigar_Ponto Then
            Senha_Valor.Clear()
        End If
        'quando o micro não esta obrigado ao ponto.. entra o password e não limpa ao gravar as horas
        'só limpa ao inicar o modulo..
        Tela_Pai.Controlador_Lancar.Linha.Data = CDate(Tela_Pai.Controlador_Lancar.MSSQL_GetDate.ToShortDateString)
        ' Moves focus off the clear button to the next control in tab order.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Marks every key as handled up front; only keys that reach Case Else are released to normal
    ''' processing.
    ''' </summary>
    Private Sub UC_Livro_Ponto_Lancar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Try
            ' Each function key fills one slot only while it is still blank, so an existing time
            ' is never overwritten from the keyboard. The first letter picks the period, matching
            ' the Manha/Tarde/Noite/Extra fields, and the second picks E for Entrada or S for
            ' Saida.
            Select Case e.Key
                Case Key.F2
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar.Gravar(False)
                    End If
                Case Key.Escape
                    If Me.IsEnabled Then
                        Tela_Pai.Botoes_Controle_Tela.Fechar()
                    End If
                Case Key.F4
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Entrada_Manha) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("M", "E")
                        B_Gravar.Focus()
                    End If
                Case Key.F5
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Saida_Manha) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("M", "S")
                        B_Gravar.Focus()
                    End If

                Case Key.F6
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Entrada_Tarde) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("T", "E")
                        B_Gravar.Focus()
                    End If
                Case Key.F7
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Saida_Tarde) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("T", "S")
                        B_Gravar.Focus()
                    End If

                Case Key.F8
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Entrada_Noite) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("N", "E")
                        B_Gravar.Focus()
                    End If
                Case Key.F9
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Saida_Noite) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("N", "S")
                        B_Gravar.Focus()
                    End If

                Case Key.F10
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Entrada_Extra) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("E", "E")
                        B_Gravar.Focus()
                    End If
                Case Key.F11
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Saida_Extra) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("E", "S")
                        B_Gravar.Focus()
                    End If
                Case Else
                    e.Handled = False
            End Select
            ' WPF reports F10 as Key.System with the real key in SystemKey, so this second check
            ' catches F10 after the first Select has set Handled to False.
            Select Case e.SystemKey
                Case Key.F10
                    e.Handled = True
                    If String.IsNullOrWhiteSpace(Tela_Pai.Controlador_Lancar.Linha.Entrada_Extra) Then
                        Tela_Pai.Controlador_Lancar.Valida_Data("E", "E")
                        B_Gravar.Focus()
                    End If
            End Select

        Catch ex As Exception
            ' Chooses the control tied to the error message. It starts from B_Sair, or B_Gravar
            ' while saving is enabled. When punching is not mandatory, it is replaced by
            ' Funcionario_Codigo if enabled, otherwise Senha_Valor.
            Dim tecla_movimentar As Control = B_Sair
            If B_Gravar.IsEnabled Then
                tecla_movimentar = B_Gravar
            End If
            If Not Tela_Pai.Obrigar_Ponto Then
                If Funcionario_Codigo.IsEnabled Then
                    tecla_movimentar = Funcionario_Codigo
                Else
                    tecla_movimentar = Senha_Valor
                End If
            End If
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                Tela_Pai.Tela_em_Si, "Atenção", ex.Message, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Pequeno, , tecla_movimentar)
        End Try

    End Sub

    ''' <summary>
    ''' Focus is set on every load, but the rest runs once per instance because a Static local in an
    ''' instance method keeps its value between calls.
    ''' </summary>
    Private Sub UC_Livro_Ponto_Lancar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Funcionario_Codigo.Focus()
        Static Ja_Carregado As Boolean
        If Ja_Carregado Then
            Return
        End If
        Ja_Carregado = True


        'Esta desta forma para forçar a carga inicial..
        Tela_Pai.Controlador_Lancar.Linha.Data = CDate(Tela_Pai.Controlador_Lancar.Data_Hora_Atual.ToShortDateString)
        'Levando em consideração, que é carga inicial
        _DChecker = New DirtyChecker
        ' The container must be set before Start; Forcar_Carregar(True) then follows, the same
        ' sequence used after each save.
        _DChecker.Container = Grid_Conteudo_Horarios
        _DChecker.Start()
        _DChecker.Forcar_Carregar(True)
    End Sub

    ''' <summary>
    ''' Ocorreu_Erro is set to True first and cleared only after Gravar_Linha returns, so any
    ''' exception leaves the save marked as failed.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        e.Ocorreu_Erro = True
        Dim Mensagem As String = ""
        Dim Erro As Control = B_Gravar
        Try
            ' The password must reach the controller before Busca_Funcionario and Gravar_Linha,
            ' which run in that order.
            Tela_Pai.Controlador_Lancar.Senha = Me.Senha_Valor.Password
            Tela_Pai.Controlador_Lancar.Busca_Funcionario()
            Tela_Pai.Controlador_Lancar.Gravar_Linha(True)
            e.Ocorreu_Erro = False

            ' After a successful write the checker is restarted and reloaded. A mandatory punch
            ' then hands control back to the parent through Gravacao_Obrigatoria_Finalizada.
            _DChecker.Start()
            _DChecker.Forcar_Carregar(True)
            If Tela_Pai.Obrigar_Ponto Then
                Tela_Pai.Gravacao_Obrigatoria_Finalizada()
            End If
            Funcionario_Codigo.Focus()
        Catch oex_cob As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = oex_cob.Message
            ' A missing employee also puts the message on the code field itself; a missing
            ' password sends the error to the password box. Other field names keep B_Gravar as the
            ' target.
            Select Case oex_cob.Nome_Campo
                Case "Funcionário"
                    Erro = Funcionario_Codigo
                    Funcionario_Codigo.Mensagem_Erro = oex_cob.Message
                Case "Senha"
                    Mensagem = oex_cob.Message
                    Erro = Senha_Valor
            End Select
            'Se cair aqui é porque validou o funcionario como objeto
        Catch oex_ci As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' An incorrect-field error is always tied to the password box here, whatever field it
            ' names.
            Mensagem = oex_ci.Message
            Erro = Senha_Valor

        Catch ex As Exception


            Mensagem = ex.Message

        End Try
        ' A dialog appears only when a message was captured, so a successful save shows nothing.
        If Mensagem <> "" Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                Tela_Pai.Tela_em_Si, "Atenção", Mensagem, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Pequeno, , Erro)
        End If

    End Sub

    ''' <summary>
    ''' When punching is mandatory, leaving means shutting down the whole application after
    ''' confirmation, with "Não" as the default. Otherwise only this screen closes.
    ''' </summary>
    Private Sub B_Sair_Click(sender As Object, e As RoutedEventArgs) Handles B_Sair.Click
        If Tela_Pai.Obrigar_Ponto Then
            Dim resp_dialogo = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O sistema será encerrado, deseja continuar?", B_Sair, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Pequeno)
            If resp_dialogo = "Sim" Then
                Application.Current.Shutdown()
            End If
        Else
            Tela_Pai.Botoes_Controle_Tela.Fechar()
        End If


    End Sub


    Private Sub Funcionario_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Funcionario_Codigo.Clicou_Lupa
        ' Builds the search screen with three templates (simple, medium, complete) and a fresh
        ' employee class instance on every click.
        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Funcionarios, Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Outros", "Estilo_Borda_Externa_Outros", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Normal, New S9_Classes.Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' The handler is attached to each new instance, so template changes on the current search
        ' control photo loading.
        AddHandler _Pesquisa_Funcionario.Alterou_Template, AddressOf Alterou_Template_Funcionario

        Dim Janela_Pai As Window = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of System.Windows.Window)(Me)
        Dim Elemento_Tela As FrameworkElement = Tela_Pai
        ' Shrinks the parent to the search screen's minimum height. If the window is a
        ' JaltaRioJanela_Host, the window is resized as well when each animation completes.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Elemento_Tela,
                               Elemento_Tela.ActualHeight,
                               _Pesquisa_Funcionario.Altura_Minima,
                               Nothing, 100, 0,
                               Sub()
                                   Elemento_Tela.Height = _Pesquisa_Funcionario.Altura_Minima
                                   If TypeOf Janela_Pai Is JaltaRioControls.JaltaRioJanela_Host Then
                                       Janela_Pai.Width = _Pesquisa_Funcionario.Largura_Minima
                                   End If
                               End Sub, False)

        ' When the width animation ends, the search opens fully transparent and then fades in, so
        ' it is never shown at the old size.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Elemento_Tela,
                              Elemento_Tela.ActualWidth,
                              _Pesquisa_Funcionario.Largura_Minima,
                              Nothing, 100, 0,
                              Sub()
                                  _Pesquisa_Funcionario.Opacity = 0
                                  _Pesquisa_Funcionario.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Senha_Valor, Funcionario_Codigo.Text, New Thickness(10), Funcionario_Codigo, False, True, True, True, True)
                                  JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionario, 100, 0, Nothing, True)
                                  Elemento_Tela.Width = _Pesquisa_Funcionario.Largura_Minima
                                  If TypeOf Janela_Pai Is JaltaRioControls.JaltaRioJanela_Host Then
                                      Janela_Pai.Height = _Pesquisa_Funcionario.Altura_Minima
                                  End If
                              End Sub, False)

    End Sub
    Private Sub Alterou_Template_Funcionario(send As Object, Nome_Template As String)
        ' Photos are searched only while the complete template is active; switching to any other
        ' template turns them off.
        _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
    End Sub
    ''' <summary>
    ''' Whether cancelled or not, the parent is animated back to its own MinHeight and MinWidth.
    ''' </summary>
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa


        Dim Janela_Pai As Window = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of System.Windows.Window)(Me)
        Dim Elemento_Tela As FrameworkElement = Tela_Pai

        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Elemento_Tela,
                                           Elemento_Tela.ActualHeight,
                                           Tela_Pai.MinHeight,
                                           Nothing, 100, 0,
                                           Sub() Elemento_Tela.Height = Tela_Pai.MinHeight,
                                           True
                                          )

        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Elemento_Tela,
                                            Elemento_Tela.ActualWidth,
                                            Tela_Pai.MinWidth,
                                            Nothing, 100, 0,
                                            Sub() Elemento_Tela.Width = Tela_Pai.MinWidth,
                                            True
                                           )
        ' A cancelled or empty selection leaves Detalhe_Funcionario as it was.
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Return

            ' The employee's Ordem, Codigo and Apelido are written while Desabilita_Buscas is
            ' True, which is reset to False once all three are set.
            Tela_Pai.Controlador_Lancar.Detalhe_Funcionario.Desabilita_Buscas = True
            With Tela_Pai.Controlador_Lancar.Detalhe_Funcionario
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido
            End With
            Tela_Pai.Controlador_Lancar.Detalhe_Funcionario.Desabilita_Buscas = False
        End If



    End Sub
    ''' <summary>
    ''' Runs only when leaving the employee code field, and does nothing while both the code and
    ''' password fields are disabled.
    ''' </summary>
    Private Sub Campos_Cabecalho_LostFocus(sender As Object, e As RoutedEventArgs) Handles Funcionario_Codigo.LostFocus
        If Not Funcionario_Codigo.IsEnabled AndAlso Not Senha_Valor.IsEnabled Then
            Return
        End If

        ' Pushes the typed code into the binding at once, so Valor_Salvar below reflects what is
        ' on screen.
        Funcionario_Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Dim Mensagem As String = ""
        Dim Erro As Control = Funcionario_Codigo
        ' A positive Valor_Salvar triggers validation. If validation passes, editing is enabled
        ' and the checker is reloaded. A missing or zero value, such as a cleared code, turns
        ' editing off without any message.
        If Tela_Pai.Controlador_Lancar.Detalhe_Funcionario.Valor_Salvar IsNot Nothing AndAlso Tela_Pai.Controlador_Lancar.Detalhe_Funcionario.Valor_Salvar > 0 Then

            Try
                Tela_Pai.Controlador_Lancar.Valida_Funcionario()
                Tela_Pai.Controlador_Lancar.Habilita_Alteracao = True
                _DChecker.Forcar_Carregar(True)
            Catch oex_cob As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

                Mensagem = oex_cob.Message
                ' Same mapping as in Valida_Gravacao: an employee error marks the code field and a
                ' password error targets the password box.
                Select Case oex_cob.Nome_Campo
                    Case "Funcionário"
                        Erro = Funcionario_Codigo
                        Funcionario_Codigo.Mensagem_Erro = oex_cob.Message
                    Case "Senha"
                        Erro = Senha_Valor
                End Select

            Catch oex_ci As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
                Mensagem = oex_ci.Message
                ' Unlike Valida_Gravacao, an incorrect field moves the error to the password box
                ' only when that field is the password; otherwise it stays on Funcionario_Codigo.
                Select Case oex_ci.Nome_Campo
                    Case "Senha"
                        Erro = Senha_Valor
                End Select


            Catch ex As Exception


                Mensagem = ex.Message

            End Try
        Else

            Tela_Pai.Controlador_Lancar.Habilita_Alteracao = False
        End If


        If Mensagem <> "" Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                Tela_Pai.Tela_em_Si, "Atenção", Mensagem, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Pequeno, , Erro)
        End If

    End Sub


End Class
