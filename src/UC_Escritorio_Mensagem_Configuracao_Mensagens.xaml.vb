' A WPF user control for deleting messages, bound to one lazily created Classe_Mensagens instance.
' The user picks a deletion criterion with radio buttons and can pick an employee through a popup
' search. Opening the search grows the control with animations, and closing it shrinks the control
' back. The chosen employee's data is copied into the controller's Detalhe_Funcionario. The delete
' button runs the controller's asynchronous deletion. The back button, the Escape key and a header
' close all end in the same animated hide, which raises Concluiu_Apagar_Mensagens.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Escritorio_Mensagem_Configuracao_Mensagens

#Region "Atributos"

    ''' <summary>
    ''' Passed as the duration argument to every resize animation in this control. Height and width
    ''' use the same value, so both animations run side by side and finish together.
    ''' </summary>
    Private Tempo As Decimal = 100

    ''' <summary>
    ''' Declared WithEvents so that Terminou_Pesquisa is handled below. Each click on the magnifier
    ''' replaces it with a new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)

    Private WithEvents _Controlador_Mensagem As Classe_Mensagens

#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Creates the controller on first access. The binding, the handlers and the deletion all go
    ''' through this property, so they share one instance.
    ''' </summary>
    Private ReadOnly Property Controlador_Mensagem As Classe_Mensagens
        Get
            If IsNothing(_Controlador_Mensagem) Then
                _Controlador_Mensagem = New Classe_Mensagens
            End If
            Return _Controlador_Mensagem
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event Concluiu_Apagar_Mensagens()

#End Region

#Region "Eventos Teclado"

    Private Sub UC_Escritorio_Mensagem_Configuracao_Mensagens_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled. Only Escape keeps that flag; any other key is released so
        ' it keeps routing. When B_Voltar is disabled, Escape is still swallowed but does nothing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Eventos Load"
    Private Sub UC_Escritorio_Mensagem_Configuracao_Mensagens_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire more than once for the same control. This per-instance static flag means
        ' the DataContext and the defaults are set only the first time. Later loads therefore do
        ' not reset the user's choices back to 15.
        Static _dataBound As Boolean = False
        If _dataBound Then
            Exit Sub
        End If
        _dataBound = True

        DataContext = Controlador_Mensagem

        ' The default criterion is "keep by quantity", keeping 15 messages.
        Controlador_Mensagem.Check_Quantidade = True
        Controlador_Mensagem.Quantidade_Mensagens_Manter = 15
        B_Voltar.Focus()
    End Sub
#End Region

#Region "Busca Funcionario"

    Private Sub TextBox_Pesquisa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Pesquisa.Clicou_Lupa
        ' A new search screen is built on each click, with three templates, "Nome" as the search
        ' field and a new filter screen.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                                                                                {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                                                                                "Estilo_Expander_Busca_Escritorio",
                                                                                                                                                                                                "Estilo_Borda_Externa_Escritorio",
                                                                                                                                                                                                "Nome",
                                                                                                                                                                                                New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                                                                                Nothing, Nothing, False, False, Nothing, "",
                                                                                                                                                                                                "Últimos Acessados",
                                                                                                                                                                                                Nothing, True, Nothing, False,
                                                                                                                                                                                                CType(1, Ambiente.Versao_Shop),
                                                                                                                                                                                                New S9_Classes.Classe_Funcionarios(False, False),
                                                                                                                                                                                                Nothing, Nothing, "", Nothing)
        ' Photos are searched only while the complete template is shown. Switching to the simple
        ' or medium template turns them off again.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Registros_Pagina = 3
        End With
        _Pesquisa_Funcionarios.MinHeight = 532
        _Pesquisa_Funcionarios.MinWidth = 908

        ' The control grows to the popup's minimum size of 532 by 908 before the search opens. The
        ' height animation only fixes the final height. The width animation's completion opens the
        ' search at opacity 0 and then fixes the width. The popup therefore appears only after the
        ' width animation ends.
        Dim AnimatedPanel As FrameworkElement = Me
        Animar_Altura(AnimatedPanel,
                      AnimatedPanel.ActualHeight,
                      _Pesquisa_Funcionarios.MinHeight,
                      Nothing,
                      Tempo,
                      0,
                      Sub() AnimatedPanel.Height = _Pesquisa_Funcionarios.MinHeight,
                      False)
        Animar_Largura(AnimatedPanel,
                      AnimatedPanel.ActualWidth,
                      _Pesquisa_Funcionarios.MinWidth,
                      Nothing,
                      Tempo,
                      0,
                      Sub()
                          _Pesquisa_Funcionarios.Opacity = 0
                          _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, TextBox_Pesquisa, TextBox_Pesquisa.Text, New Thickness(10, 10, 10, 10), TextBox_Pesquisa, False, True, True, True, True)
                          AnimatedPanel.Width = _Pesquisa_Funcionarios.MinWidth
                      End Sub,
                      False)
    End Sub

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        ' The control shrinks back to its own MinHeight and MinWidth whether or not the search was
        ' cancelled. A selection is applied only when the search was not cancelled and an entity
        ' came back.
        Dim AnimatedPanel As FrameworkElement = Me
        Animar_Altura(AnimatedPanel,
                      AnimatedPanel.ActualHeight,
                      Me.MinHeight,
                      Nothing,
                      Tempo,
                      0,
                      Sub() AnimatedPanel.Height = Me.MinHeight,
                      True)
        Animar_Largura(AnimatedPanel,
                      AnimatedPanel.ActualWidth,
                      Me.MinWidth,
                      Nothing,
                      Tempo,
                      0,
                      Sub() AnimatedPanel.Width = Me.MinWidth,
                      True)

        If Not Cancelado Then
            If Not IsNothing(Entidade_Selecionada) Then
                ' The three values are written while Desabilita_Buscas is True, and the flag is
                ' set back to False afterwards. Whatever that flag gates stays off while Ordem,
                ' Codigo and Apelido are copied into Valor_Salvar, Valor_Chave and Valor_Detalhe.
                Controlador_Mensagem.Detalhe_Funcionario.Desabilita_Buscas = True

                Controlador_Mensagem.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
                Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
                Controlador_Mensagem.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

                Controlador_Mensagem.Detalhe_Funcionario.Desabilita_Buscas = False
            End If
        End If

    End Sub

    Private Sub RadioButton_Minhas_Checked(sender As Object, e As RoutedEventArgs) Handles ComboBoxItem_Minhas.Selected
        ' Loads the manager folders for the logged-in user, identified by its Ordem.
        Controlador_Mensagem.Pesquisar_Pastas_Funcionario_Gerenciador(Ambiente.Usuario_Atual.Instancia.Ordem)
    End Sub

    Private Sub RadioButton_Outros_Checked(sender As Object, e As RoutedEventArgs) Handles ComboBoxItem_Outros.Selected
        ' Clears the folders and then sets Valor_Chave to 0 and back to its earlier value. Setting
        ' it twice makes the property receive a real change even when the same employee stays
        ' selected. The current folder is also cleared.
        Controlador_Mensagem.Lista_Pastas_Gerenciador.Clear()
        Dim Entidade_Employee As Object = Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave
        Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = 0
        Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = Entidade_Employee
        Controlador_Mensagem.Pasta_Atual = ""
    End Sub

#End Region

#Region "Eventos Buttons"

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        Apagar_Mensagens()
    End Sub

#End Region

#Region "RadioButtons"

    ''' <summary>
    ''' Unchecking a criterion sets its value back to zero or Nothing and clears the matching
    ''' input's error text. A stale value or error message then cannot carry into the next deletion.
    ''' </summary>
    Private Sub RadioButton_Quantidade_Unchecked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Quantidade.Unchecked

        Controlador_Mensagem.Quantidade_Mensagens_Manter = 0
        TextBox_Quantidade.Mensagem_Erro = ""

    End Sub

    Private Sub RadioButton_Dias_Unchecked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Dias.Unchecked

        Controlador_Mensagem.Quantidade_Dias_Manter = 0
        TextBox_Dias.Mensagem_Erro = ""

    End Sub

    Private Sub RadioButton_Periodo_Unchecked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Periodo.Unchecked

        ' The period criterion has two inputs, so both dates and both error messages are reset.
        Controlador_Mensagem.Data_Inicio_Manter = Nothing
        DatePicker_Inicial.Mensagem_Erro = ""
        Controlador_Mensagem.Data_Fim_Manter = Nothing
        DatePicker_Final.Mensagem_Erro = ""

    End Sub

#End Region

#Region "LostFocus"

    Private Sub Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca.LostFocus
        ' A key of Nothing or 0 means no employee is selected. In that case the folder list is
        ' emptied when the search box loses focus.
        If Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave Is Nothing OrElse Controlador_Mensagem.Detalhe_Funcionario.Valor_Chave = 0 Then
            Controlador_Mensagem.Lista_Pastas_Gerenciador.Clear()
        End If
    End Sub


#End Region

#Region "Acoes"

    ''' <summary>
    ''' Hides the control over 300 and raises Concluiu_Apagar_Mensagens when the hide finishes. It
    ''' takes no parameters, so the KeyDown handler can call it directly.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Concluiu_Apagar_Mensagens(), False, Nothing)
    End Sub

    Private Async Sub Apagar_Mensagens()
        ' Maps the checked criterion to a code: Todas 0, Quantidade 1, Dias 2, Periodo 3. If no
        ' radio button is checked, -1 is passed as it stands.
        Dim Quais As Integer = -1
        If RadioButton_Todas.IsChecked Then
            Quais = 0
        ElseIf RadioButton_Quantidade.IsChecked Then
            Quais = 1
        ElseIf RadioButton_Dias.IsChecked Then
            Quais = 2
        ElseIf RadioButton_Periodo.IsChecked Then
            Quais = 3
        End If
        ' A False result leaves the control open. Only a successful deletion closes the header.
        If Await Controlador_Mensagem.Apagar_Mensagens(Quais) Then
            Cabecalho.Fechar()
        End If
    End Sub

#End Region

#Region "Cabeçalho"
    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Cancels the header's own close and instead runs the same animated hide as the back
        ' button. Both exit paths therefore end by raising Concluiu_Apagar_Mensagens.
        e.Cancelar = True
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Concluiu_Apagar_Mensagens(), False, Nothing)
    End Sub

#End Region

End Class
