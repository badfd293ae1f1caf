' Lets a user delete messages, either from their own folders or from another employee's folders,
' filtered by message count, by days or by a date period. The lazily created Classe_Mensagens
' controller is the DataContext and holds every filter value. The button validates the filters,
' shows a wait spinner and starts a search. The controller then raises Pesquisa_Concluida, whose
' handler deletes the messages in the controller's Lista, reloads the folders and hides the
' spinner, so the spinner in _Tela_Espera spans both handlers. The employee lookup enlarges the
' parent screen with animations and shrinks it back when the lookup finishes.
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Public Class UC_Mensagens2_Gerenciador_Mensagens

#Region " Variáveis e Propriedades "

    Private Sub UC_Mensagens2_Gerenciador_Mensagens_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is kept per instance, so the setup below runs only
        ' on this control's first Loaded even if it is unloaded and loaded again.
        Static Executado_Inicial As Boolean = False

        If Executado_Inicial Then Exit Sub
        Executado_Inicial = True

        ' Reading the property creates the controller here, so the bindings and the WithEvents
        ' hookup exist from the first load.
        Me.DataContext = Controlador_Mensagem

        'Por default a pesquisa vai apenas as últimas 15 mensagens.
        Controlador_Mensagem.Check_Quantidade = True
        Controlador_Mensagem.Quantidade_Mensagens_Manter = 15

    End Sub

    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa is handled; a new instance is assigned on each
    ''' magnifier click, and the handler follows whichever instance is current.
    ''' </summary>
    Dim WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Passed as the duration to every animation, Exibir and the lookup's fade-in.
    ''' </summary>
    Dim Tempo As Decimal = 100 ' tempo utilizado em todas as animações e transição de telas.

    Private ReadOnly Property Tela_Pai As UC_Mensagens2_Gerenciador
        Get
            ' The logical tree is searched again on every access; the parent supplies the root and
            ' host for dialogs and the minimum size restored after the lookup.
            Return Localiza_Logical_Parent(Of UC_Mensagens2_Gerenciador)(Me, Nothing)
        End Get
    End Property

    Private ReadOnly Property Controlador_Mensagem As Classe_Mensagens
        Get
            ' Assigning the WithEvents field here is what attaches Apaga_Mensagens to
            ' Pesquisa_Concluida.
            If _Controlador_Mensagem Is Nothing Then
                _Controlador_Mensagem = New Classe_Mensagens
            End If
            Return _Controlador_Mensagem
        End Get
    End Property

#End Region

#Region "Programação pessoal"

#Region "Pesquisa"

    Private WithEvents _Controlador_Mensagem As Classe_Mensagens 'declaração da classe controladora

    Private Sub TextBox_Pesquisa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Pesquisa.Clicou_Lupa

        ' A fresh lookup screen is built on every click, seeded with the text already typed in
        ' TextBox_Pesquisa.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Funcionarios.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                ' Photos are searched only while the full template is shown; switching to the
                ' simple or medium template turns them off.
                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
            End Sub

        _Pesquisa_Funcionarios.Controlador.Controlador_Filtro.Registros_Pagina = 3 'Para forçar a pesquisa, manter para funcionar o parent.



        _Pesquisa_Funcionarios.MinHeight = 532 'propriedade de a janela definir a largura e altura
        _Pesquisa_Funcionarios.MinWidth = 908

        ' Captured before the animations start because their completion callbacks read it later.
        Dim Janela_Responsavel_Local As Window = Localiza_Logical_Parent(Of MessagesPanel)(Me, Nothing).Janela_Responsavel 'defini uma variável local para a janela.
        Dim Tela As FrameworkElement = Tela_Pai

        'Aqui eu animo o tamanho da janela, para o tamanho do consulta.
        Animar_Altura(Tela, Tela.ActualHeight, _Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0,
            Sub()
                Tela.Height = _Pesquisa_Funcionarios.MinHeight
                If TypeOf Janela_Responsavel_Local Is JaltaRioJanela_Host Then
                    Janela_Responsavel_Local.Width = _Pesquisa_Funcionarios.MinWidth
                End If
            End Sub, False)
        Animar_Largura(Tela, Tela.ActualWidth, _Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0,
            Sub()
                ' The lookup opens invisible and Exibir fades it in, so it appears only after the
                ' width has reached 908.
                _Pesquisa_Funcionarios.Opacity = 0
                _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, TextBox_Pesquisa, TextBox_Pesquisa.Text, New Thickness(10, 10, 10, 10), TextBox_Pesquisa, False, True, True, True, True)
                _Pesquisa_Funcionarios.Exibir(Tempo, 0, Nothing, True)
                Tela.Width = _Pesquisa_Funcionarios.MinWidth
                If TypeOf Janela_Responsavel_Local Is JaltaRioJanela_Host Then
                    Janela_Responsavel_Local.Height = _Pesquisa_Funcionarios.MinHeight
                End If
            End Sub, False)

    End Sub

    ''' <summary>
    ''' Runs whether or not the lookup was cancelled, so the parent screen always shrinks back to
    ''' its own MinHeight and MinWidth.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        Dim Janela_Responsavel_Local As Window = Localiza_Logical_Parent(Of MessagesPanel)(Me, Nothing).Janela_Responsavel 'defini uma variável local para a janela.
        Dim Tela As FrameworkElement = Tela_Pai

        'Sub para animar a altura e a largura.
        Animar_Altura(Tela, Tela.ActualHeight, Tela_Pai.MinHeight, Nothing, Tempo, 0, Sub() Tela.Height = Tela_Pai.MinHeight, True)
        Animar_Largura(Tela, Tela.ActualWidth, Tela_Pai.MinWidth, Nothing, Tempo, 0, Sub() Tela.Width = Tela_Pai.MinWidth, True)

        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Desabilita_Buscas is turned on before the three values change and off afterwards, so
            ' they are written as one group.
            Controlador_Mensagem.Detalhe_Funcionario.Desabilita_Buscas = True

            ' Ordem goes into Valor_Salvar, the employee key later used for the search and the
            ' deletion. Codigo and Apelido only fill the key and display fields.
            Controlador_Mensagem.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Mensagem.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

            Controlador_Mensagem.Detalhe_Funcionario.Desabilita_Buscas = False
        End If

    End Sub


#End Region


#End Region

#Region "Ações "

#Region "Pesquisar as Pastas aos clicar no botão"
    Private Sub RadioButton_Minhas_Checked(sender As Object, e As RoutedEventArgs) Handles ComboBoxItem_Minhas.Selected
        ' Loads the folders of the logged-in user, identified by Ordem.
        Controlador_Mensagem.Pesquisar_Pastas_Funcionario_Gerenciador(Ambiente.Usuario_Atual.Instancia.Ordem)
    End Sub

    Private Sub RadioButton_Outros_Checked(sender As Object, e As RoutedEventArgs) Handles ComboBoxItem_Outros.Selected
        Controlador_Mensagem.Lista_Pastas_Gerenciador.Clear()
        ' The key is set to 0 and then back to its previous value, so it passes through a change
        ' even when the same employee stays selected. The folder list and the current folder are
        ' cleared first.
        Dim Valor_Anterior = Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave
        Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = 0
        Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = Valor_Anterior
        Controlador_Mensagem.Pasta_Atual = ""
    End Sub

#End Region

#Region "Botão concluir que também pesquisa."
    ''' <summary>
    ''' Created by the click handler and hidden and cleared either by a catch block or by
    ''' Apaga_Mensagens once the search finishes.
    ''' </summary>
    Dim _Tela_Espera As Espera_Circular
    ''' <summary>
    ''' On success the spinner stays up. Deletion happens only when the controller raises
    ''' Pesquisa_Concluida.
    ''' </summary>
    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click
        _Tela_Espera = New Espera_Circular
        Exibir_Tela(_Tela_Espera, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        'Aqui eu defino o foco na tela, caso haja algum erro, tiver que exibir a tela de alerta ao usuário.
        Dim Controle_Foco As Control = Tela_Pai.Button_Voltar

        ' Focus returns to the parent's back button unless a catch below points it at the field in
        ' error.
        Try 'esse try é para erros gerados por ações situadas da chamada da base de dados para frente. Os erros são lançados na camada dados, mas tratados na interface.
            Controlador_Mensagem.Valida_Campos_Gerenciador()
            If ComboBoxItem_Minhas.IsSelected Then
                Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Controlador_Mensagem.Pasta_Atual, False)
            Else
                Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Controlador_Mensagem.Detalhe_Funcionario.Valor_Salvar, Controlador_Mensagem.Pasta_Atual, False)
            End If

        Catch ex As Campo_Obrigatorio_Branco
            Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            _Tela_Espera = Nothing
            Select Case ex.Nome_Campo
                ' A missing folder marks no field, so focus stays on the back button.
                Case "Pasta"
                Case "Quantidade mensagens"
                    TextBox_Quantidade.Mensagem_Erro = ex.Message
                    Controle_Foco = TextBox_Quantidade
                Case "Dias a manter"
                    TextBox_Dias.Mensagem_Erro = ex.Message
                    Controle_Foco = TextBox_Dias
                Case "Data Inicial"
                    DatePicker_Inicial.Mensagem_Erro = ex.Message
                    Controle_Foco = DatePicker_Inicial
                Case "Data Final"
                    DatePicker_Final.Mensagem_Erro = ex.Message
                    Controle_Foco = DatePicker_Final
            End Select

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Campo_Incorreto

            Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            _Tela_Espera = Nothing

            ' Only Data Inicial is mapped. Any other incorrect field shows the dialog with the
            ' default focus.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    DatePicker_Inicial.Mensagem_Erro = ex.Message
                    Controle_Foco = DatePicker_Inicial

            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)


        Catch ex As Exception
            Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            _Tela_Espera = Nothing

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#Region "Se radio buttons for desmarcados limpam-se os filtros e mensagens de erros."

    Private Sub RadioButton_Quantidade_Unchecked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Quantidade.Unchecked
        ' Unchecking a filter zeroes its value and clears its error, so an old value or error does
        ' not remain once another filter is chosen.
        Controlador_Mensagem.Quantidade_Mensagens_Manter = 0
        TextBox_Quantidade.Mensagem_Erro = ""
    End Sub

    Private Sub RadioButton_Dias_Unchecked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Dias.Unchecked
        Controlador_Mensagem.Quantidade_Dias_Manter = 0
        TextBox_Dias.Mensagem_Erro = ""
    End Sub

    Private Sub RadioButton_Periodo_Unchecked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Periodo.Unchecked
        Controlador_Mensagem.Data_Inicio_Manter = Nothing
        DatePicker_Inicial.Mensagem_Erro = ""
        Controlador_Mensagem.Data_Fim_Manter = Nothing
        DatePicker_Final.Mensagem_Erro = ""
    End Sub
#End Region

#Region "Perdeu o foco"
    Private Sub Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca.LostFocus
        ' If the employee field is left without a valid key (Nothing or 0), the folder list is
        ' emptied so it no longer shows an earlier employee's folders.
        If Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave Is Nothing OrElse DirectCast(Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave, Integer) = 0 Then
            Controlador_Mensagem.Lista_Pastas_Gerenciador.Clear()
        End If
    End Sub
#End Region

#Region "Apagar Mensagens "
    ''' <summary>
    ''' Marks the event handled. If the search failed, it hides the spinner and shows the error, and
    ''' focus moves to the next control when the dialog closes.
    ''' </summary>
    Private Sub Apaga_Mensagens(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Mensagem.Pesquisa_Concluida

        e.Handled = True

        If Not e.Exception Is Nothing Then
            Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            _Tela_Espera = Nothing
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Funcionario = 0
        ' The employee is chosen by the same rule as in Button_Apagar_Click, so the deletion
        ' targets the same owner as the search.
        If ComboBoxItem_Minhas.IsSelected Then
            Funcionario = Ambiente.Usuario_Atual.Instancia.Ordem
        Else
            Funcionario = Controlador_Mensagem.Detalhe_Funcionario.Valor_Salvar
        End If

        ' Deletes the messages the search left in Lista, then reloads that employee's folders so
        ' emptied folders disappear before the spinner is hidden.
        Controlador_Mensagem.Exclui_Mensagens_Gerenciador(Controlador_Mensagem.Lista, Funcionario)
        Controlador_Mensagem.Pesquisar_Pastas_Funcionario_Gerenciador(Funcionario)

        Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        _Tela_Espera = Nothing
    End Sub
#End Region

#End Region

End Class
