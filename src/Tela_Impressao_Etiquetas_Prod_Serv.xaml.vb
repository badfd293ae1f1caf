Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Excecao.Excecoes.Validacao
Imports System.Data.Linq.SqlClient
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Interop


Public Class Tela_Impressao_Etiquetas_Prod_Serv 
    Inherits JaltaRioTela_Acoplavel
#Region " Açoes relacionadas a declaração da tela "
#Region " Variáveis Globais da tela"
    Private WithEvents _DChecker As New DirtyChecker
    Private WithEvents _Controlador As Classe_Etiquetas_Prod_Serv
    Private _UC_Impressao_Etiquetas_Prod_Serv_Manutencao As EmployeeSearchScreen
    Private _UC_Impressao_Etiquetas_Prod_Serv_Gerar_Estoque As UC_Impressao_Etiquetas_Prod_Serv_Gerar_Estoque
    Private _UC_Impressao_Etiquetas_Prod_Serv_Impressao As UC_Impressao_Etiquetas_Prod_Serv_Impressao

    Public ReadOnly Property Controlador() As Classe_Etiquetas_Prod_Serv
        Get
            ' Created on first use, so every caller gets the same controller instance.
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Etiquetas_Prod_Serv
            End If
            Return _Controlador
        End Get
    End Property
#End Region

    Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        Me.DataContext = Controlador
        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
    End Sub

    Private Sub Tela_Impressao_Etiquetas_Prod_Serv_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Verifica se alguma tecla de atalho foi acionada.
        e.Handled = True
        Select Case e.Key
            Case Key.F5 'Limpa os campos na tela para a inserção de uma nova linha.
                ' The shortcut acts only when the button itself could be clicked.
                If B_Limpar.IsEnabled Then B_Limpar_Click()
            Case Key.F2
                If B_Gravar.IsEnabled Then B_Gravar.Gravar(False)
            Case Key.F3, Key.F4 ' Nada implementado
                e.Handled = False
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Impressao_Etiquetas_Prod_Serv_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again each time the screen re-enters the visual tree; this flag keeps the
        ' user control lookups, configuration loads and dirty checker start to the first load
        ' only.
        Static JaCarregado As Boolean = False
        If JaCarregado Then Exit Sub
        JaCarregado = True

        ' Inicializações necessárias
        _UC_Impressao_Etiquetas_Prod_Serv_Manutencao = Slider_Menu.Retorna_UserControl(Of EmployeeSearchScreen)()
        _UC_Impressao_Etiquetas_Prod_Serv_Gerar_Estoque = Slider_Menu.Retorna_UserControl(Of UC_Impressao_Etiquetas_Prod_Serv_Gerar_Estoque)()
        _UC_Impressao_Etiquetas_Prod_Serv_Impressao = Slider_Menu.Retorna_UserControl(Of UC_Impressao_Etiquetas_Prod_Serv_Impressao)()
        ' The print user control gets a reference to this screen through Tela_Pai.
        _UC_Impressao_Etiquetas_Prod_Serv_Impressao.Tela_Pai = Me

        Controlador.Carregar_Configuracoes_Tela()
        Controlador.Carregar_Configuracoes_Impressoes()

        ' Inicio da verificação se há alterações no formulário para exibição do botão Salvar
        _DChecker.Container = Me
        _DChecker.Start()

        ' Ponha o foco onde estará inicializado no Load do SLIDER
        Busca_Codigo_Funcionario.Focus()
    End Sub

#End Region

#Region "      EVENTO Clicou_Lupa "

    ' Clicou no Botao Lupa para fazer a BUSCA de FUNCIONÁRIO (ASSOCIADO)
    Private Sub Busca_Codigo_Funcionario_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Codigo_Funcionario.Clicou_Lupa
        Controlador.Detalhe_Funcionario.Selecionar(Tela_Raiz, Tela_em_Si, "Funcionários - Busca", Slider_Menu, Nothing, Busca_Codigo_Funcionario.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Codigo_Funcionario, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Laranja, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Botao - Limpar"
    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        Controlador.Nova_Linha()
        Busca_Codigo_Funcionario.Focus()
        ' Para quando clicar em NOVO, limpar o detalhe do funcionário para não continuar trazendo 
        ' tudo sobre o último registro gravado, o que pode ser um erro de gravação
        Controlador.Detalhe_Funcionario.Inicializar()
        Busca_Codigo_Funcionario.Focus()
        ' Para quando clicar em NOVO, limpar o detalhe do produto para não continuar trazendo 
        ' tudo sobre o último registro gravado, o que pode ser um erro de gravação
        _UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Detalhe_Prod_Serv.Inicializar()
    End Sub
#End Region

#Region " Funções Implementadas na Tela "

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Failure is assumed from the start, so the early exit for a product error and every catch
        ' report a failed save; only a completed save clears it.
        e.Ocorreu_Erro = True

        ' Aqui devemos COLOCAR TODAS AS CRÍTICAS ANTES DA GRAVAÇÃO E INDICAR O OBJETO TELA(SENDER) A RECEBER O FOCO
        ' NO CASO DE UMA CRÍTICA SEM SUCESSO:

        ' DECLARAÇÃO DE VARIÁVEL QUE CONTERÁ A INFORMAÇÃO SOBRE QUAL OBJETO RECEBERÁ O FOCO CASO ALGUMA CRÍTICA SEJA INVÁLIDA

        Dim obj_foco As FrameworkElement = Nothing

        ' A pending error on the product search field stops the save before any other check, and
        ' the dialog sends focus back to that field.
        If String.IsNullOrEmpty(_UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Busca_Codigo_Prod_Serv.Mensagem_Erro) = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", _UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Busca_Codigo_Prod_Serv.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Busca_Codigo_Prod_Serv, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Marks from an earlier attempt are cleared so that only the fields failing this attempt
        ' show an error.
        Limpa_Mensagens_Erro(Me)
        Try
            Controlador.Gravar_Linha(_UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Detalhe_Prod_Serv.Linha_Detalhe, _UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Detalhe_Prod_Serv_Lote.Valor_Chave)

            ' After a successful save the product detail is reset and the checker restarted, so
            ' the next line starts empty and B_Gravar follows changes from this point on.
            _UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Detalhe_Prod_Serv.Inicializar()
            _DChecker.Start()

            e.Ocorreu_Erro = False
            Pesquisar()
            e.Objeto_Foco = _UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Busca_Codigo_Prod_Serv
        Catch ex As Campo_Obrigatorio_Branco
            ' Nome_Campo picks the field to mark and focus. A name not listed here leaves obj_foco
            ' as Nothing, so the dialog has no field to send focus to.
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    obj_foco = Me.Busca_Codigo_Funcionario
                    Busca_Codigo_Funcionario.Mensagem_Erro = ex.Message
                Case "Produto"
                    obj_foco = Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Busca_Codigo_Prod_Serv
                    Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Busca_Codigo_Prod_Serv.Mensagem_Erro = ex.Message
                Case "Quantidade"
                    obj_foco = Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Quantidade
                    Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Quantidade.Mensagem_Erro = ex.Message
                Case "Lote"
                    obj_foco = Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Informa_Lote
                    Me._UC_Impressao_Etiquetas_Prod_Serv_Manutencao.Informa_Lote.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, obj_foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other failure sends focus back to the save button.
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Async Private Sub Pesquisar()
        Await Pesquisar_Etiquetas()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Saving is possible only while the checker reports changes; the F2 shortcut checks this
        ' same IsEnabled state.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "  Botão Gerar   "
      Private Sub B_Gerar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar.Click
          Gerar()
      End Sub

      Async Private Sub Gerar()
          ' *********************  ROTINA PARA EVITAR FICAR CLICANDO NO BOTÃO *************************************
          Me.B_Gerar.IsEnabled = False
          ' ********************************************************************************************************
          Dim Espera_Circular As Espera_Circular
          Espera_Circular = Modulo_Animacoes.Exibir_Espera(Me.Tela_Raiz)
          Await Controlador.Gerar()
          Me.B_Gerar.IsEnabled = True
          ' When the wait overlay closes, focus goes back to the Gerar button.
          Modulo_Animacoes.Ocultar_Tela(Espera_Circular, , , True, AddressOf B_Gerar.Focus)
      End Sub
#End Region

#Region "  Botão IMPRIMIR  "
      Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
          Imprimir()
      End Sub

      Async Private Sub Imprimir()
          ' *********************  ROTINA PARA EVITAR FICAR CLICANDO NO BOTÃO *************************************
          Me.B_Imprimir.IsEnabled = False
          ' ********************************************************************************************************
          Dim Espera_Circular As Espera_Circular
          Espera_Circular = Modulo_Animacoes.Exibir_Espera(Me.Tela_Raiz)
          Await Controlador.Imprimir()
          Me.B_Imprimir.IsEnabled = True

          Modulo_Animacoes.Ocultar_Tela(Espera_Circular, , , True, Sub() B_Imprimir.Focus())
      End Sub

#End Region

#Region "Tratamento de Erros"
    Private Sub Ocorreu_Erro_Pesquisa_Async(Ex As Exception) Handles _Controlador.Ocorreu_Erro_Pesquisar
        ' The error event may arrive off the UI thread. WPF controls can only be used on their own
        ' thread, so the dialog is shown through the dispatcher.
        Application.Current.Dispatcher.Invoke(Sub()
                                                  Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Busca_Codigo_Funcionario, Nothing, "", TextAlignment.Center, False, True, False)
                                              End Sub)
    End Sub
#End Region

End Class
