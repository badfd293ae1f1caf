' Collects the filters for a sales-target report and prints it. The constructor binds the form to
' a Classe_Meta_Venda_Relatorio controller, loads the targets and computes dates. In "my target"
' mode it calls Preenche_Filial_Funcionario and locks the three lookup fields. Printing shows a
' wait overlay and calls Pesquisar_Meta; the controller's Pesquisa_Concluida event later hides the
' overlay and either opens the report or shows the error. The employee lookup animates the screen
' to the size of a search panel, shrinks it back when the search ends, and copies the chosen
' employee into Detalhe_Vendedor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Metas_Vendas

#Region "Interface"
    ''' <summary>
    ''' Identifies this screen to the help system: the F1 branch of KeyDown passes it to
    ''' Abrir_Ajuda.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Relatorio_Metas_Vendas
        End Get
    End Property
#End Region

#Region "Atributos"

    ''' <summary>
    ''' Declared WithEvents so Pesquisa_Concluida reaches its handler below. It is also the
    ''' DataContext, so the XAML bindings read and write its members.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Meta_Venda_Relatorio
    ''' <summary>
    ''' One overlay instance is shared by the print click and the completion handler. Each path that
    ''' ends the print, whether error, validation failure or success, hides it again.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Fixed in the constructor. It decides the header text, which fields are locked, which control
    ''' gets first focus and the wording of the print log entry.
    ''' </summary>
    Private _Acompanhar_Minha_Meta As Boolean

#End Region

#Region "Atributos - Busca"
    ''' <summary>
    ''' Replaced by a new instance on every click of the seller lookup. WithEvents moves the
    ''' Terminou_Pesquisa handler to whichever instance the field currently holds.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
#End Region

#Region "Construtores"

    Public Sub New(Acompanhar_Minha_Meta As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.DataContext = Controlador

        ' Targets are loaded before Calcula_Datas runs. Calcula_Datas runs again whenever the
        ' target combo selection changes.
        Controlador.Adiciona_Metas()

        _Acompanhar_Minha_Meta = Acompanhar_Minha_Meta

        Controlador.Calcula_Datas()

        If _Acompanhar_Minha_Meta Then
            Cabecalho.Text = "Acompanhar Minha Meta"

            ' In this mode the branch and seller come from Preenche_Filial_Funcionario, so their
            ' lookups are disabled and the user cannot replace them.
            Controlador.Preenche_Filial_Funcionario()
            Text_Filiais.IsEnabled = False
            Text_Vendas.IsEnabled = False
            Text_Vendedor.IsEnabled = False
        End If

    End Sub

#End Region

#Region "Eventos"

#Region "Lupas"

    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa
        ' Opens the branch search seeded with the current text. Text_Filiais is passed as the
        ' field the picker works against for Detalhe_Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filiais, Nothing,
                                              Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastros,
                                              Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Vendas_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendas.Clicou_Lupa
        ' Same picker settings as the branch lookup, but it feeds Detalhe_Filial_Venda through
        ' Text_Vendas.
        Controlador.Detalhe_Filial_Venda.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Vendas, Nothing,
                                                    Text_Vendas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                    Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastros,
                                                    Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa
        ' Three template names are offered, simple, medium and complete, with "Nome" passed
        ' alongside them.
        Me._Pesquisa_Funcionario =
            New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
                "Funcionários - Busca", New String() {"Busca_Simples_Funcionarios",
                                                      "Busca_Media_Funcionarios",
                                                      "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento",
                "Estilo_Borda_Externa_Movimento", "Nome",
                New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False),
                Nothing, Nothing, "", Nothing)

        With _Pesquisa_Funcionario.Controlador.Controlador_Filtro
            ' Limits the search results to three records per page.
            .Registros_Pagina = 3
        End With

        ' Photos are searched only while the complete template is active; switching to either
        ' other template sets Pesquisar_Fotos to False.
        AddHandler Me._Pesquisa_Funcionario.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        ' 100 ms is the duration of both resize animations and of the fade-in below.
        Dim Valor As Decimal = 100
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Height and width animations start together. When the height animation ends, the element
        ' height is pinned to the panel minimum and, inside a JaltaRioJanela_Host, the window
        ' width is set.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Funcionario.Altura_Minima), Nothing,
                                       CInt(Valor), 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Funcionario.Altura_Minima

                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Funcionario.Largura_Minima
                                           End If
                                       End Sub, False)

        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Funcionario.Largura_Minima), Nothing,
                                        CInt(Valor), 0,
                                        Sub()
                                            ' The panel starts fully transparent so that Exibir
                                            ' can fade it in over 100 ms after Abrir_Selecao.
                                            _Pesquisa_Funcionario.Opacity = 0

                                            Me._Pesquisa_Funcionario.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Cbo_Descricao_Meta, Text_Vendedor.Text, Nothing,
                                                                                   Text_Vendedor, False, True, True, True, True)

                                            Extensoes_Opacidade.Exibir(_Pesquisa_Funcionario, CInt(Valor), 0, Nothing, True)

                                            ' After the fade starts, the element width is pinned
                                            ' to the panel minimum and, in a host window, the
                                            ' window height is set.
                                            Elemento.Width = _Pesquisa_Funcionario.Largura_Minima

                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Funcionario.Altura_Minima
                                            End If
                                        End Sub, False)
    End Sub
#End Region

    Private Sub Tela_Rel_Metas_Vendas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front. The Else branch clears the flag, so only F1 and Escape are
        ' consumed and other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Metas_Vendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. The focus logic
        ' therefore runs only on the first Loaded, even if the control is loaded again.
        Static Carregado As Boolean

        If Carregado Then Return

        Carregado = True

        If _Acompanhar_Minha_Meta Then
            Cbo_Descricao_Meta.Focus()
        Else
            Text_Filiais.Focus()
        End If

    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click

        ' The overlay is shown before any check, so every branch below has to hide it.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)

        Dim campo_pode_estar_vazio = Nothing

        Try
            ' Without the Corporate flag, the overlay is hidden and the message dialog opens in
            ' the hide callback. The method does not return here and goes on to Pesquisar_Meta.
            If Not Ambiente.Seguranca.Habilita_Corporate Then
                Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate_Relatorio,
                                                                                            Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir,
                                                                                            Nothing, "", TextAlignment.Center, False, True, False)
                                                                         End Sub, False, Nothing)
            End If

            ' Validation failures surface here as exceptions. A finished search is reported
            ' through Pesquisa_Concluida instead.
            Controlador.Pesquisar_Meta()

            ' For example, in "my target" mode this yields "Imprimiu relatório Acompanhar minha
            ' meta".
            Dim descricao = "Imprimiu relatório" + If(_Acompanhar_Minha_Meta, " Acompanhar minha meta", " Metas de Vendas")

            Log.Log.Escrever(Log.Enum.Modulo.Cadastros_Basicos, Log.Enum.Telas.Relatorio_Metas_Vendas, Log.Enum.Acao_INTERMEDIARIO.Imprimir, descricao)

        Catch ex As Campo_Obrigatorio_Branco
            ' Maps the missing field's name to its control and shows the message on that control.
            ' Any other name leaves campo_pode_estar_vazio as Nothing, and the dialog receives
            ' Nothing.
            Select Case ex.Nome_Campo
                Case "Meta de Venda"
                    campo_pode_estar_vazio = Me.Cbo_Descricao_Meta
                    Me.Cbo_Descricao_Meta.Mensagem_Erro = ex.Message
                Case "Filial"
                    campo_pode_estar_vazio = Me.Text_Filiais
                    Me.Text_Filiais.Mensagem_Erro = ex.Message
            End Select

            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                                                                                        Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                                                                        CType(campo_pode_estar_vazio, UIElement),
                                                                                        Nothing, "", TextAlignment.Center, False, True, False)
                                                                     End Sub, False, Nothing)

        Catch ex As Exception
            ' Unexpected errors get the same overlay-then-dialog sequence, titled "Erro".
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,
                                                                                        Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                                                                        CType(campo_pode_estar_vazio, UIElement),
                                                                                        Nothing, "", TextAlignment.Center, False, True, False)
                                                                     End Sub, False, Nothing)
        End Try
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' On failure the overlay is hidden, the error dialog is shown with btnImprimir as its
        ' control argument, and the report is not opened.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", e.Exception.Message,
                                                                                        Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir,
                                                                                        Nothing, "", TextAlignment.Center, False, True, False)
                                                                     End Sub, False, Nothing)
            Exit Sub
        End If

        Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                                     ' Retorno_Foco is set before the report opens, and
                                                                     ' both steps run only after the overlay has finished
                                                                     ' hiding. The report receives the target combo's
                                                                     ' current text.
                                                                     Relatorio.Retorno_Foco = btnImprimir

                                                                     Controlador.Abrir_Relatorio(Me.Cbo_Descricao_Meta.Text)
                                                                 End Sub, False, Nothing)

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        ' When docking inside a JaltaRioJanela_Host, the window is made non-resizable; other
        ' window types are left unchanged.
        Dim janela As Window = Janela_Responsavel

        If TypeOf (janela) Is JaltaRioJanela_Host Then
            janela.ResizeMode = ResizeMode.NoResize
        End If

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Swallows double clicks on the control buttons so they do not reach the handlers below.
        e.Handled = True
    End Sub

    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa
        Dim Tempo As Decimal = 100
        Dim Elemento As FrameworkElement = Me

        ' The screen shrinks back to Tela_Raiz's minimum size whether the search was cancelled or
        ' not.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           Elemento.Height = Tela_Raiz.MinHeight
                                       End Sub, True)

        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            Elemento.Width = Tela_Raiz.MinWidth
                                        End Sub, True)

        ' Cancellation or an empty selection leaves the current seller unchanged.
        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' Desabilita_Buscas stays True while the three values are assigned and is switched off
        ' afterwards. Ordem goes into Valor_Salvar, Codigo into Valor_Chave and Apelido into
        ' Valor_Detalhe.
        Controlador.Detalhe_Vendedor.Desabilita_Buscas = True

        Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido

        Controlador.Detalhe_Vendedor.Desabilita_Buscas = False

    End Sub

    Private Sub Cbo_Descricao_Meta_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Cbo_Descricao_Meta.SelectionChanged
        ' Recomputes the dates for the newly selected target, the same call the constructor makes.
        Controlador.Calcula_Datas()
    End Sub

#End Region

End Class
