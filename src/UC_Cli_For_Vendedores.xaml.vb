' A user control that gives four employee lookup fields (two salespeople and two technicians) one
' shared employee search window. Each lookup click records which field started it in
' _Tipo_Tela_Aberta, builds a fresh search, limits it to active employees at 3 per page, and opens
' it over the parent screen. The single Terminou_Pesquisa handler reads that marker to decide
' which detail on Tela_Pai.Controlador_Cli_For receives the chosen employee. It then clears the
' search field. Only one search can be pending at a time because the marker and the search
' instance are single fields.
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Classes

Public Class UC_Cli_For_Vendedores

    ''' <summary>
    ''' Must be assigned before any lookup click: every handler reads Tela_Raiz, Tela_Em_Si and
    ''' Controlador_Cli_For through it, so a Nothing value makes the click or the finish handler
    ''' throw.
    ''' </summary>
    Public Property Tela_Pai As Tela_Cli_For

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on Terminou_Pesquisa follows whatever instance is
    ''' stored here; each assignment detaches the old object and attaches the new one.
    ''' </summary>
    Private WithEvents _Pesquisa_Tecnico_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Written by each click handler before the search opens and read only when the search
    ''' finishes, so the result goes to the field that started it.
    ''' </summary>
    Private _Tipo_Tela_Aberta As Tipo_Tela

    ''' <summary>
    ''' The four values map one-to-one onto the Detail_Vendedor1/2 and Detalhe_Tecnico1/2 targets
    ''' chosen in Terminou_Pesquisa.
    ''' </summary>
    Private Enum Tipo_Tela
        Vendedor1 = 0
        Vendedor2 = 1
        Tecnico1 = 2
        Tecnico2 = 3
    End Enum

    'Busca Vendedor 1
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        ' Set before the window opens so that the finish handler sees this slot.
        _Tipo_Tela_Aberta = Tipo_Tela.Vendedor1
        ' Assigning Nothing detaches Terminou_Pesquisa from any earlier search before the new
        ' instance is attached below.
        _Pesquisa_Tecnico_Vendedor = Nothing

        ' The constructor arguments are identical in all four click handlers, so any change here
        ' has to be repeated in the other three to keep the lookups consistent.
        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", _
                                                                                             New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, _
                                                                                             Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Shop9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search is on only while the Busca_Completa_Funcionarios template is active. The
        ' lambda reads the field when the event fires rather than a captured instance.
        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_Funcionarios", True, False)

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' The search is anchored on Busca_Vendedor and seeded with its current text.
        ' Busca_Vendedor2 is passed as the following control, giving the chain Vendedor1 →
        ' Vendedor2 → Técnico1 → Técnico2 → Visita_Segunda.
        Call _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Vendedor2, Busca_Vendedor.Text, New Thickness(30, 25, 30, 25), Busca_Vendedor, False, True, True, True, True)
    End Sub

    'Busca Vendedor 2
    Private Sub Busca_Vendedor2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor2.Clicou_Lupa
        ' Marks the second salesperson slot so the result lands in Detalhe_Vendedor2.
        _Tipo_Tela_Aberta = Tipo_Tela.Vendedor2
        _Pesquisa_Tecnico_Vendedor = Nothing

        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", _
                                                                                             New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, _
                                                                                             Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Shop9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_Funcionarios", True, False)

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' Seeded from Busca_Vendedor2's text, with Busca_Tecnico as the following control in the
        ' chain.
        Call _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Tecnico, Busca_Vendedor2.Text, New Thickness(30, 25, 30, 25), Busca_Vendedor2, False, True, True, True, True)

    End Sub

    'Busca Tecnico 1
    Private Sub Busca_Tecnico_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Tecnico.Clicou_Lupa
        ' Marks the first technician slot so the result lands in Detalhe_Tecnico1.
        _Tipo_Tela_Aberta = Tipo_Tela.Tecnico1
        _Pesquisa_Tecnico_Vendedor = Nothing

        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", _
                                                                                             New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, _
                                                                                             Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Shop9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_Funcionarios", True, False)

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' Seeded from Busca_Tecnico's text, with Busca_Tecnico2 as the following control.
        Call _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Tecnico2, Busca_Tecnico.Text, New Thickness(30, 25, 30, 25), Busca_Tecnico, False, True, True, True, True)
    End Sub

    'Busca Tecnico 2
    Private Sub Busca_Tecnico2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Tecnico2.Clicou_Lupa
        ' Marks the second technician slot so the result lands in Detalhe_Tecnico2.
        _Tipo_Tela_Aberta = Tipo_Tela.Tecnico2
        _Pesquisa_Tecnico_Vendedor = Nothing

        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", _
                                                                                             New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, _
                                                                                             Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Shop9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_Funcionarios", True, False)

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' Last field in the chain, so Visita_Segunda is passed as the following control.
        Call _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Visita_Segunda, Busca_Tecnico2.Text, New Thickness(30, 25, 30, 25), Busca_Tecnico2, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Cancelado is never read; only whether Entidade_Selecionada is Nothing decides if the target
    ''' detail changes.
    ''' </summary>
    Private Sub _Pesquisa_Tecnico_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico_Vendedor.Terminou_Pesquisa
        Select Case _Tipo_Tela_Aberta
            Case Tipo_Tela.Tecnico1
                ' Desabilita_Buscas is raised before the values are written and lowered
                ' afterwards. This happens even when nothing was selected, so the detail ends
                ' enabled in every case.
                Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico1.Desabilita_Buscas = True
                ' A Nothing entity leaves the detail's previous key, saved value and text
                ' untouched.
                If Not Entidade_Selecionada Is Nothing Then
                    ' Codigo goes to the key, Ordem to the value saved and Apelido to the display
                    ' text; the same mapping is repeated for all four slots.
                    Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico1.Valor_Chave = Entidade_Selecionada.Codigo
                    Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico1.Valor_Salvar = Entidade_Selecionada.Ordem
                    Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico1.Valor_Detalhe = Entidade_Selecionada.Apelido
                End If
                Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico1.Desabilita_Buscas = False
            Case Tipo_Tela.Tecnico2
                ' Same raise, write, lower sequence as Tecnico1, targeting Detalhe_Tecnico2.
                Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico2.Desabilita_Buscas = True
                If Not Entidade_Selecionada Is Nothing Then
                    Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico2.Valor_Chave = Entidade_Selecionada.Codigo
                    Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico2.Valor_Salvar = Entidade_Selecionada.Ordem
                    Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico2.Valor_Detalhe = Entidade_Selecionada.Apelido
                End If
                Tela_Pai.Controlador_Cli_For.Detalhe_Tecnico2.Desabilita_Buscas = False
            Case Tipo_Tela.Vendedor1
                ' Same sequence for the first salesperson detail.
                Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor1.Desabilita_Buscas = True
                If Not Entidade_Selecionada Is Nothing Then
                    Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor1.Valor_Chave = Entidade_Selecionada.Codigo
                    Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor1.Valor_Salvar = Entidade_Selecionada.Ordem
                    Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor1.Valor_Detalhe = Entidade_Selecionada.Apelido
                End If
                Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor1.Desabilita_Buscas = False
            Case Tipo_Tela.Vendedor2
                ' Same sequence for the second salesperson detail.
                Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor2.Desabilita_Buscas = True
                If Not Entidade_Selecionada Is Nothing Then
                    Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
                    Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
                    Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido
                End If
                Tela_Pai.Controlador_Cli_For.Detalhe_Vendedor2.Desabilita_Buscas = False
        End Select
        ' Dropping the instance detaches this handler, so the next click always starts from a
        ' fresh search.
        _Pesquisa_Tecnico_Vendedor = Nothing
    End Sub

End Class
