' Provides the filter panel of the grouped profitability report, where each filter field opens a
' lookup through the parent screen's controller. The parent screen is found by walking up the
' visual tree and then cached, and every handler reaches the controller and the root screens
' through it. The salesperson filter builds its own simple search screen restricted to
' salespeople. It animates this control up to that search's minimum size before showing it, then
' shrinks back to the root screen's minimum when the search ends and copies the chosen employee
' into the controller's salesperson detail. Every other lookup goes through Selecionar on the
' matching controller detail, and each one names the next field in a fixed chain. On load, the
' three configurable search fields are hidden according to the product configuration.
Imports S9_DirtyChecker.DirtyChecker
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Funcoes
Public Class UC_Rel_Lucratividade_Agrupada_Filtros
    ''' <summary>
    ''' Cache for Tela_Pai; it stays Nothing until the parent lookup succeeds, or until a value is
    ''' assigned through the setter.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Lucratividade_Agrupada

    Public Property Tela_Pai As Tela_Rel_Lucratividade_Agrupada
        Get
            ' The parent is searched for only while the cache is empty. If this control is not
            ' inside a Tela_Rel_Lucratividade_Agrupada, the result stays Nothing and the search
            ' repeats on every read. The handlers below dereference Tela_Pai directly, so they
            ' require the control to be hosted in that screen.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Lucratividade_Agrupada)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Lucratividade_Agrupada)
            _Tela_Pai = value
        End Set
    End Property
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Pesquisa_Vendedores_Terminou_Pesquisa follows
    ''' this field. When a click assigns a new instance, VB moves that handler to the new search
    ''' screen.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        ' A fresh search screen is built on every lupa click, so filter settings and handlers from
        ' an earlier search do not carry over. The third name in the template array is the one
        ' tested in the Alterou_Template handler below.
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)(
"Funcionários  - Busca",
New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
"Estilo_Expander_Busca_Movimento",
"Estilo_Borda_Externa_Movimento",
"Nome",
New Tela_Funcionarios_Busca_Filtro(),
Nothing,
Nothing,
False,
False,
                                                    Nothing,
                                                    "",
                                                    "Últimos Acessados",
                                                    Nothing,
                                                    True,
                                                    Nothing,
                                                    False,
                                                    S9_Ambiente.Ambiente.Versao_Shop.Todas,
                                                    New S9_Classes.Classe_Funcionarios(False, False),
                                                    Nothing,
                                                    Nothing,
                                                    "",
                                                    Nothing)
        ' Define Captura de Eventos/Alterações ao Template
        AddHandler _Pesquisa_Vendedores.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              ' Photo search is on only while the complete
                                                              ' template is active. Switching to the simple or
                                                              ' medium template sets it back to False.
                                                              _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                          End Sub

        ' Carrega Pré Configurações de Filtros de acordo com a tabela antes da carga (Imp: usar o campo Carga do .DataGrid ao inves do New so no xaml)
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            ' Limits the employee list to salespeople: every technician-related flag is False,
            ' Vendedor alone is True, and the page size is 3 records.
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3

        End With
        ' Predefine o TamanhoMinimo dos Controles Internos
        _Pesquisa_Vendedores.MinHeight = 432
        _Pesquisa_Vendedores.MinWidth = 908

        ' The window and the control are captured before the animations start, so both completion
        ' callbacks resize the same objects.
        Dim Janela As Window = Tela_Pai.Janela_Responsavel
        Dim Controle As FrameworkElement = Me

        ' The height is animated first, up to the search screen's minimum. The callback then fixes
        ' Height at that value so it holds after the 100 ms animation. The host window is resized
        ' only when it is a JaltaRioJanela_Host.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Controle, CInt(Controle.ActualHeight), CInt(_Pesquisa_Vendedores.Altura_Minima), Nothing, 100, 0, Sub()
                                                                                                                                        Controle.Height = _Pesquisa_Vendedores.Altura_Minima
                                                                                                                                        If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                            Janela.Width = _Pesquisa_Vendedores.Largura_Minima
                                                                                                                                        End If

                                                                                                                                    End Sub, False)
        ' The search screen is opened only in this callback, after the width animation finishes.
        ' It is first made fully transparent, and Exibir then brings it in over 100 ms. Afterwards
        ' the control's Width is fixed at the minimum, and a host window has its Height set to the
        ' search's minimum height.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Controle, CInt(Controle.ActualWidth), CInt(_Pesquisa_Vendedores.Largura_Minima), Nothing, 100, 0, Sub()
                                                                                                                                        _Pesquisa_Vendedores.Opacity = 0
                                                                                                                                        ' The text already typed in Busca_Vendedor becomes
                                                                                                                                        ' the initial search text. Busca_Vendedor is passed
                                                                                                                                        ' as the originating field and Busca_Classe_Cliente
                                                                                                                                        ' as the following one, the same next-field pattern
                                                                                                                                        ' used by the other lookups.
                                                                                                                                        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me.Busca_Classe_Cliente, CType(Busca_Vendedor, TextBox).Text, New Thickness(10, 40, 10, 10), Me.Busca_Vendedor, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                                                        _Pesquisa_Vendedores.Exibir(100, 0, Nothing, True)
                                                                                                                                        Controle.Width = _Pesquisa_Vendedores.Largura_Minima
                                                                                                                                        If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                            Janela.Height = _Pesquisa_Vendedores.Altura_Minima
                                                                                                                                        End If
                                                                                                                                    End Sub, False)
    End Sub
    ''' <summary>
    ''' Runs when the search screen closes, whether it was confirmed or cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        Dim Duracao As Decimal = 100
        Dim Controle As FrameworkElement = Me
        ' The resize back to the root screen's minimum height and width happens before the cancel
        ' and empty checks, so the control shrinks even when nothing is chosen. Each callback
        ' fixes the final size once its 100 ms animation completes.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Controle,
                                                  CInt(Controle.ActualHeight),
                                                  CInt(Me.Tela_Pai.Tela_Raiz.MinHeight),
                                                  Nothing,
                                                  CInt(Duracao),
                                                  0,
                                                  Sub()
                                                      Controle.Height = Me.Tela_Pai.Tela_Raiz.MinHeight
                                                  End Sub,
                                                  True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Controle,
                                                  CInt(Controle.ActualWidth),
                                                  CInt(Me.Tela_Pai.Tela_Raiz.MinWidth),
                                                  Nothing,
                                                  CInt(Duracao),
                                                  0,
                                                  Sub()
                                                      Controle.Width = Me.Tela_Pai.Tela_Raiz.MinWidth
                                                  End Sub,
                                                  True)
        ' A cancelled search or a missing selection leaves the salesperson detail unchanged.
        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub
        ' Repassar os Valores da Busca
        With Me.Tela_Pai.Controlador.Detalhe_Vendedor
            ' Desabilita_Buscas is raised before the three values are written and lowered after
            ' them, so the assignments are made with that flag on. Valor_Salvar receives Ordem,
            ' Valor_Chave receives Codigo, and Valor_Detalhe receives Apelido.
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With

    End Sub
    ''' <summary>
    ''' Same pattern as every lookup below: the root and current screens come from Tela_Pai, the
    ''' field's current text is the initial search, and the clicked field is the origin. The field
    ''' after it in the chain is passed fourth; here that is Busca_Fabricante.
    ''' </summary>
    Private Sub Busca_Classe_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Classe_Cliente.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe_Cliente.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Classes de Clientes - Busca", Me.Busca_Fabricante, Nothing, CType(Busca_Classe_Cliente, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Busca_Classe_Cliente, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    ''' <summary>
    ''' Passes Busca_Classe as the following field, continuing the chain Fabricante, Classe,
    ''' SubClasse, Grupo, Familia, Pesquisa1.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fabricante.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Me.Busca_Classe, Nothing, CType(Busca_Fabricante, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Busca_Fabricante, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Classes - Busca", Me.Busca_SubClasse, Nothing, CType(Busca_Classe, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Busca_Classe, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Me.Busca_Grupo, Nothing, CType(Busca_SubClasse, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Busca_SubClasse, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Grupos - Busca", Me.Busca_Familia, Nothing, CType(Busca_Grupo, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Busca_Grupo, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Famílias - Busca", Me.Text_Pesquisa1, Nothing, CType(Busca_Familia, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Busca_Familia, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' The title comes from the controller's configurable label. For example, if Pesquisa1 holds
    ''' "Cor", the lookup is titled "Cor - Busca". Text_Pesquisa2 is passed as the following field.
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Me.Text_Pesquisa2, Nothing, CType(Text_Pesquisa1, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Pesquisa1, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Me.Text_Pesquisa3, Nothing, CType(Text_Pesquisa2, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Pesquisa2, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' As the last field in the chain, Text_Pesquisa3 passes itself both in the following-field
        ' slot and as the origin.
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Me.Text_Pesquisa3, Nothing, CType(Text_Pesquisa3, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Pesquisa3, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
    ''' <summary>
    ''' Runs on every Loaded event. It only collapses fields and never sets them back to Visible, so
    ''' once a field is hidden it stays hidden on later loads.
    ''' </summary>
    Private Sub UC_Rel_Lucratividade_Agrupada_Filtros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Each flag collapses three elements together: the search text box, its description and
        ' its detail. A disabled search leaves no empty row behind.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False Then
            Me.Text_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Me.Descricao_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Me.Detalhe_Pesquisa1.Visibility = Windows.Visibility.Collapsed
        End If
        If Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False Then
            Me.Text_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Me.Descricao_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Me.Detalhe_Pesquisa2.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Me.Text_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Me.Descricao_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Me.Detalhe_Pesquisa3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The whole group is hidden only when all three flags are False. With USAR_PESQUISA1
        ' False, USAR_PESQUISA2 True and USAR_PESQUISA3 False, only the rows for searches 1 and 3
        ' collapse, and the group stays visible.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False And Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False And Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Me.Grupo_Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

End Class
