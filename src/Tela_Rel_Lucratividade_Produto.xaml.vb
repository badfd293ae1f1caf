' Runs a report screen whose two panels are taken from a slider menu, and binds the screen to a
' report controller. The print button shows a wait screen and asks the controller to search.
' Validation exceptions from that search are matched by field name to the control to flag, and a
' dialog is shown whose callback moves the slider to that control. The wait screen is hidden by
' each catch block, or by the controller's Pesquisa_Concluida event, which then opens the report.
' Ctrl+P triggers printing and Escape closes the screen.
Imports S9_Classe_Dados.View_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classe_Dados.Util.Validacao
Imports S9_Funcoes.Dialogo
Imports S9_Classe_Dados
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Rel_Lucratividade_Produto

#Region "Variaveis"
    Private _UC_Rel_Lucratividade_Produto_Geral As UC_Rel_Lucratividade_Produto_Geral
    Private _UC_Rel_Lucratividade_Produto_Filtros As UC_Rel_Lucratividade_Produto_Filtros

#End Region

#Region "Propriedade"

    Readonly Property UC_Rel_Lucratividade_Produto_Geral As UC_Rel_Lucratividade_Produto_Geral
        Get
            Return _UC_Rel_Lucratividade_Produto_Geral
        End Get
    End Property

    Readonly Property UC_Rel_Lucratividade_Produto_Filtros As UC_Rel_Lucratividade_Produto_Filtros
        Get
            Return _UC_Rel_Lucratividade_Produto_Filtros
        End Get
    End Property


    ''' <summary>
    ''' WithEvents lets Controlador_Pesquisa_Concluida attach to this instance with Handles. The
    ''' same object becomes the DataContext in the constructor.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Lucratividade_Por_Produto_Relatorio
    Private Tela_Espera As New S9_Funcoes.Espera_Circular

#End Region

#Region "Construtores"

#End Region

#Region "Procedimentos"

    Public Sub New()
        ' Adição do método "InitializeComponent".
        InitializeComponent()

        ' The panels are fetched from Slider_Menu rather than created, so the properties point at
        ' the instances the menu displays. This needs InitializeComponent to have run, because
        ' Slider_Menu is built there.
        _UC_Rel_Lucratividade_Produto_Geral = Slider_Menu.Retorna_UserControl(Of UC_Rel_Lucratividade_Produto_Geral)()
        _UC_Rel_Lucratividade_Produto_Filtros = Slider_Menu.Retorna_UserControl(Of UC_Rel_Lucratividade_Produto_Filtros)()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Controlador
    End Sub

    Private Sub btnImprimir_Click() Handles BtnImprimir.Click
        Dim Componente As Control
        Dim Aba As JaltaRioSliderItem
        Dim Usercontrol As UserControl

        Componente = Nothing
        Usercontrol = Nothing
        ' Fixed to the Geral panel because every field named in the Campo_Obrigatorio_Branco and
        ' Campo_Incorreto catches lives there.
        Usercontrol = UC_Rel_Lucratividade_Produto_Geral

        Limpa_Mensagens_Erro(Me)
        ' Defaults to Geral. Only the "Fabricante" case switches it to Filtros, which is why the
        ' Campo_Corporate dialog selects Aba.UserControl instead of Usercontrol.
        Aba = Geral
        Try

            ' Each catch block below hides the wait screen again. On success,
            ' Controlador_Pesquisa_Concluida hides it.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

            Controlador.Pesquisar()

            Dim mensagem = "Imprimiu relatório"

            Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Relatorios, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Relatorio_Por_Produto, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, mensagem)
        Catch ex As Campo_Corporate
            Select Case ex.Nome_Campo
                Case "Fornecedor"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.Text_Fornecedor

                    UC_Rel_Lucratividade_Produto_Geral.Text_Fornecedor.Mensagem_Erro = ex.Message
                ' The two cost cases only pick the control to select and leave its Mensagem_Erro
                ' untouched.
                Case "Custo Venda"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.UCMV

                Case "Custo Medio Venda"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.UCMMV

                Case "Fabricante"
                    Componente = UC_Rel_Lucratividade_Produto_Filtros.Busca_Fabricante

                    UC_Rel_Lucratividade_Produto_Filtros.Busca_Fabricante.Mensagem_Erro = ex.Message
                    Aba = Filtros
            End Select

            ' The lambda runs from the dialog, moving the slider to the panel and control. If the
            ' field name matched no case, Componente is still Nothing.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , Sub()
                                                                                          Slider_Menu.Seleciona_UserControl(Aba.UserControl, Componente)
                                                                                      End Sub)

            Ocultar_Tela(Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Filial"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.Text_Filial

                    UC_Rel_Lucratividade_Produto_Geral.Text_Filial.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.DatePicker_Data_Inicial

                    UC_Rel_Lucratividade_Produto_Geral.DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.DatePicker_Data_Final

                    UC_Rel_Lucratividade_Produto_Geral.DatePicker_Data_Final.Mensagem_Erro = ex.Message
                Case "Tabela de Custo"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.cbo_Tabela

                    UC_Rel_Lucratividade_Produto_Geral.cbo_Tabela.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , Sub()
                                                                                          Slider_Menu.Seleciona_UserControl(Usercontrol, Componente)
                                                                                      End Sub)


            Ocultar_Tela(Tela_Espera)
        Catch ex As Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Componente = UC_Rel_Lucratividade_Produto_Geral.Text_Filial

                    UC_Rel_Lucratividade_Produto_Geral.Text_Filial.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , Sub()
                                                                                          Slider_Menu.Seleciona_UserControl(Usercontrol, Componente)
                                                                                      End Sub)

            Ocultar_Tela(Tela_Espera)
        Catch ex As Exception
            ' Componente is only assigned inside the other catch blocks, so here it is still
            ' Nothing.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , Componente)

            Ocultar_Tela(Tela_Espera)

        End Try
    End Sub
#End Region

#Region "Eventos"

    Private Sub Me_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The event is marked handled up front. Each branch that does not consume the key resets
        ' it, so other keys keep routing normally.
        e.Handled = True

        ' Masking with Control tests only the Ctrl bit, so Ctrl+Shift+P also counts as the
        ' shortcut.
        Dim Modificador As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Modificador Then
                    ' Checking IsEnabled keeps the shortcut from printing while the button is
                    ' disabled.
                    If BtnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Every double-click on the control buttons is marked handled during the preview phase, so
        ' it goes no further.
        e.Handled = True
    End Sub

    Private Sub Tela_Estoque_Relatorio_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again if the window is reattached. The static flag limits the initial
        ' focus on Filial to the first load.
        Static Carregada As Boolean = False

        If Carregada Then
            Exit Sub
        End If

        Carregada = True

        UC_Rel_Lucratividade_Produto_Geral.Text_Filial.Focus()

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Abrir_Relatorio is passed to Ocultar_Tela as a callback instead of being called
        ' directly, so opening the report is tied to hiding the wait screen.
        Ocultar_Tela(Tela_Espera, , , , Sub() Controlador.Abrir_Relatorio())
    End Sub
#End Region

End Class
