' Provides the magnifier-button lookups for the selection panel of a client/supplier report
' screen, writing each chosen record back into the parent screen's controller. Every handler
' reaches the root window, the screen itself and the controller through Tela_Pai, which finds the
' parent by walking up the visual tree on first use. Class and mailing-group lookups hand off to
' the controller's detail selectors. The salesperson lookup builds a filtered employee search and
' reacts to its events. The city lookup runs only when a security flag is on and reports its
' choice through a WithEvents field.
Imports System.Windows
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports System.Linq.Expressions
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Public Class UC_Rel_Cli_For_Normal_selecoes

    Private _Tela_Pai As Tela_Rel_Cli_For_Normal
    Public Property Tela_Pai As Tela_Rel_Cli_For_Normal
        Get
            ' The parent is looked up only while the cached value is Nothing, so a failed lookup
            ' is tried again on the next read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Cli_For_Normal)(Me)
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Rel_Cli_For_Normal)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below receives Selecionou_Entidade; each city
    ''' click replaces it, so only the latest dialog stays wired.
    ''' </summary>
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)

    Private Sub JaltaRioTextBox1_Classe_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes de Clientes e Fornecedores - Busca", Text_Classe, , Text_Classe.Text)
    End Sub

    Private Sub JaltaRioTextBox1_Grupo_Mala_Direta_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Grupo_Mala_Direta.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupo_Mala.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos de Mala Direta - Busca", Text_Grupo_Mala_Direta, , Text_Grupo_Mala_Direta.Text)
    End Sub


    Private Sub Text_Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Vendedor.Clicou_Lupa
        Dim _Configuracao_Filtro As Classe_Configuracoes_Filtros_Funcionarios

        With New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, UserControl_Filtro:=New Tela_Funcionarios_Busca_Filtro, Controlador:=New Classe_Funcionarios)

            ' The filter is cleared first, then limited to active employees only, with 3 records
            ' per page.
            _Configuracao_Filtro = .Controlador.Controlador_Filtro
            _Configuracao_Filtro.Limpar_Propriedades()
            _Configuracao_Filtro.Todos_Ativo_Inativo = False
            _Configuracao_Filtro.Ativo = True
            _Configuracao_Filtro.Registros_Pagina = 3

            ' Photos are searched only while the complete template is shown; switching to the
            ' simple or medium template turns them off.
            AddHandler .Alterou_Template, Sub(send As Object, Nome_Template As String)
                                              .Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_Funcionarios", True, False)
                                          End Sub

            ' Cancelling resets the salesperson key to 0. A selection writes key, detail and save
            ' value while Desabilita_Buscas is True, then sets it back to False.
            AddHandler .Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                               If Cancelado Then
                                                   Tela_Pai.Controlador.Detalhe_Cli_For_Vendedor.Valor_Chave = 0
                                               Else
                                                   Tela_Pai.Controlador.Detalhe_Cli_For_Vendedor.Desabilita_Buscas = True
                                                   Tela_Pai.Controlador.Detalhe_Cli_For_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
                                                   Tela_Pai.Controlador.Detalhe_Cli_For_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                   Tela_Pai.Controlador.Detalhe_Cli_For_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
                                                   Tela_Pai.Controlador.Detalhe_Cli_For_Vendedor.Desabilita_Buscas = False
                                               End If
                                           End Sub

            .Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Vendedor, Text_Vendedor.Text, New Thickness(30, 25, 30, 25), Text_Vendedor)
        End With

    End Sub

    Private Sub Txt_Cidade_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Txt_Cidade.Clicou_Lupa

        ' When Habilita_Corporate is False the click does nothing and no dialog opens.
        If Ambiente.Seguranca.Habilita_Corporate = False Then Exit Sub

        ' The query keeps only cities with Ordem above 0 and a non-empty name; cbo_Estados is
        ' passed in with the typed text as the starting search.
        _Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", cbo_Estados, Nothing, Txt_Cidade.Text, Nothing, Function(F) F.Ordem > 0 And F.Cidade <> "", {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100}, New Thickness, Txt_Cidade, Modelo:=S9DbContext.Modelo_Base.S9_OPERACAO)

    End Sub

    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        ' Only the first selected city is used, and First throws if the list comes back empty.
        Tela_Pai.Controlador.Valor_Cidade = Cidade_Selecionada.First.Cidade
        Tela_Pai.Controlador.Valor_Estado = Cidade_Selecionada.First.UF
    End Sub

End Class
