Imports System.ComponentModel
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Excecao
Imports S9_Classe_Dados.ExcecoesClasse_Dados

''' <summary>
''' Explicit values keep each member's number unchanged if members are reordered.
''' </summary>
Public Enum Tipo_Tela
    Fixo = 0
    Normal = 1
End Enum

''' <summary>
''' Members are named after the Entidade and Entidade_Pesquisa type parameters of
''' Tela_Busca_Simples.
''' </summary>
Public Enum Localizacoes_PK
    Entidade = 0
    Entidade_Pesquisa = 1
End Enum

Partial Public Class Tela_Busca_Simples(Of Tipo_Contexto As S9DbContext,
                                    Entidade As {New, BindableBase, INotifyPropertyChanged},
                                    Entidade_Pesquisa As {Class, New},
                                    Classe_Dados As {S9Classe_Dados(Of Entidade), IClasse_Dados_Busca_Simples},
                                    Tipo_Tela_Edicao As {UserControl, ITela_Edicao_Local, New})
    Inherits Tela_Busca_Simples
    Implements INotifyPropertyChanged,
                    ITela_Busca_Simples_Controlador(Of Classe_Dados, Entidade)

    ''' <summary>
    ''' Builds the search screen of a register. Titulo: its title. Nomes_Templates: the result layouts offered, the
    ''' one last chosen on this screen (Nome_Tela, else the title) shown first. The style names of the search expander
    ''' and of the outer border. Nome_Campo_Relevante: the field of a result kept with it among the recent items
    ''' (Ultimos_Acessados_Titulo names that list). The panels of the screen go in their places: the filter, the
    ''' additional panel (titled Titulo_UC_Adicional), the side tabs, the simple filter, the additional buttons, the
    ''' expander header and the additional content. Callback_Inicializacao creates the edit screen in place of its
    ''' parameterless constructor. Permissoes_Usuario: the user's permissions on the screen. Controlador: the data controller searched (a new one when none is given).
    ''' </summary>
    Public Sub New(Titulo As String,
                   Nomes_Templates As String(),
                   Optional Nome_Estilo_Expander_Busca As String = "",
                   Optional Nome_Estilo_Borda_Externa As String = "",
                   Optional Nome_Campo_Relevante As String = "",
                   Optional UserControl_Filtro As UserControl = Nothing,
                   Optional UserControl_Adicional As UserControl = Nothing,
                   Optional Callback_Inicializacao As Func(Of Tipo_Tela_Edicao) = Nothing,
                   Optional Usar_Wrap_Panel As Boolean = False,
                   Optional Focar_UC_Filtro_Simples As Boolean = False,
                   Optional UserControl_Filtro_Simples As UserControl = Nothing,
                   Optional Titulo_UC_Adicional As String = "",
                   Optional Ultimos_Acessados_Titulo As String = "",
                   Optional UserControl_Botoes_Adicionais As UserControl = Nothing,
                   Optional Permite_Arrastar As Boolean = True,
                   Optional UserControl_Abas_Laterais As UserControl = Nothing,
                   Optional Recentes_Salva_Busca As Boolean = False,
                   Optional Versao_Shop As Ambiente.Versao_Shop = Ambiente.Versao_Shop.Todas,
                   Optional Controlador As Classe_Dados = Nothing,
                   Optional UserControl_Expander_Cabecalho As UserControl = Nothing,
                   Optional UserControl_Conteudo_Adicional As UserControl = Nothing,
                   Optional Nome_Tela As String = "",
                   Optional Permissoes_Usuario As S9_Classes.Permissoes = Nothing)
        MyBase.New()

        Me.Titulo = Titulo
        If String.IsNullOrEmpty(Nome_Tela) Then Nome_Tela = Titulo

        _Nome_Estilo_Expander_Busca = Nome_Estilo_Expander_Busca
        _Nome_Estilo_Borda_Externa = Nome_Estilo_Borda_Externa
        If Not String.IsNullOrEmpty(Nome_Estilo_Expander_Busca) Then Expander_Buscar.Style = TryFindResource(Nome_Estilo_Expander_Busca)
        If Not String.IsNullOrEmpty(Nome_Estilo_Borda_Externa) Then Border_Externa.Style = TryFindResource(Nome_Estilo_Borda_Externa)

        _Nome_Campo_Relevante = Nome_Campo_Relevante
        _Callback_Inicializacao = Callback_Inicializacao
        _Recentes_Salva_Busca = Recentes_Salva_Busca
        _Permite_Arrastar = Permite_Arrastar
        _Usar_Wrap_Panel = Usar_Wrap_Panel
        Me.Focar_UC_Filtro_Simples = Focar_UC_Filtro_Simples
        _Permissoes_Usuario = Permissoes_Usuario

        ' Each panel given goes in its place on the screen.
        _UserControl_Filtro = Coloca_Painel(UserControl_Filtro, Grid_Opcoes)
        _UserControl_Adicional = Coloca_Painel(UserControl_Adicional, Grid_Conteudo_Extra)
        If Not _UserControl_Adicional Is Nothing Then Grid.SetColumn(_UserControl_Adicional, 1)
        _UserControl_Abas_Laterais = Coloca_Painel(UserControl_Abas_Laterais, Grid_Abas_Laterais)
        _UserControl_Filtro_Simples = Coloca_Painel(UserControl_Filtro_Simples, Grid_Filtro_Simples)
        _UserControl_Botoes_Adicionais = Coloca_Painel(UserControl_Botoes_Adicionais, Grid_Botoes_Adicionais)
        UC_Botoes_Adicionais = _UserControl_Botoes_Adicionais
        _UserControl_Expander_Cabecalho = Coloca_Painel(UserControl_Expander_Cabecalho, Grid_Expander_Header)
        If Not _UserControl_Expander_Cabecalho Is Nothing Then
            Grid.SetRow(_UserControl_Expander_Cabecalho, 2)
            Grid.SetColumn(_UserControl_Expander_Cabecalho, 1)
        End If
        _UserControl_Conteudo_Adicional = Coloca_Painel(UserControl_Conteudo_Adicional, Grid_UserControl_Adicional)

        ' The titles the caller gives replace the blank bound ones; without an additional panel its title is hidden.
        If Not String.IsNullOrEmpty(Titulo_UC_Adicional) Then Me.Titulo_UC_Adicional.Text = Titulo_UC_Adicional
        If _UserControl_Adicional Is Nothing Then Me.Titulo_UC_Adicional.Visibility = Visibility.Collapsed
        If Not String.IsNullOrEmpty(Ultimos_Acessados_Titulo) Then Titulo_UC_Recentes.Text = Ultimos_Acessados_Titulo

        _Espera_Circular_Abrir_Tela_Edicao = New Espera_Circular
        _Espera_Busca_Interna = New Espera_Circular
        _Tela_Sem_Registro = New Tela_Sem_Registro

        ' The controller searched; the results list shows its rows, and the panels placed (filter, header, additional)
        ' bind to it, as when the screen is opened for a selection.
        _Controlador = If(Controlador, Activator.CreateInstance(Of Classe_Dados)())
        Me.DataContext = _Controlador
        ListBox_Busca.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("Lista") With {.Source = _Controlador})

        ' The recent items of this screen.
        Controlador_Recentes = New Classe_Ultimos_Acessos(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela)
        ListBox_Recentes.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("Lista") With {.Source = Controlador_Recentes})

        ' The layouts offered; the one last chosen on this screen is shown first.
        _Controlador_Filtros = New Classe_Configuracoes_Filtros_Ultimo_Layout_Utilizado(Nome_Tela)
        _Layout_Utilizar = _Controlador_Filtros.ULTIMO_LAYOUT_UTILIZADO
        If Nomes_Templates Is Nothing Then Nomes_Templates = New String() {}
        Lista_Templates = New System.Collections.ObjectModel.ObservableCollection(Of Template_Busca)(Nomes_Templates.Select(Function(Nome) New Template_Busca(Nome)))
        Templates.ItemsSource = Lista_Templates
        Templates.DisplayMemberPath = "Nome_Template"
        Troca_Template(Math.Max(0, Array.IndexOf(Nomes_Templates, _Layout_Utilizar)), False)
    End Sub

    ''' <summary>
    ''' Opens the edit screen of a register from another screen, without the search: the edit screen (its own name
    ''' naming the recent items and layouts) is shown over the calling screen (Tela_Raiz_Origem, Tela_Em_Si_Origem,
    ''' the latter disabled meanwhile) and leaves it when closed (Remove_Tela). Registro: the calling screen's row it
    ''' is opened for; the caller reads that register into the controller (Controlador), which the edit screen shows.
    ''' </summary>
    Public Sub New(Tela_Raiz_Origem As Grid, Tela_Em_Si_Origem As Grid, Registro As Object)
        Me.New(GetType(Tipo_Tela_Edicao).Name, Nothing)

        Tela_Edicao.IsEnabled = True
        Modulo_Animacoes.Exibir_Tela(Tela_Edicao, Tela_Raiz_Origem, Tela_Em_Si_Origem, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>Puts the panel (when given) in the grid and returns it.</summary>
    Private Function Coloca_Painel(Painel As UserControl, Destino As Panel) As UserControl
        If Not Painel Is Nothing Then Destino.Children.Add(Painel)
        Return Painel
    End Function

    ''' <summary>The text of the last search that found nothing: while the search box still holds it, the recent
    ''' items are looked up in its place (Pesquisar_Recentes).</summary>
    Private _Texto_Nao_Localizado As String

    ''' <summary>
    ''' Searches through the controller: Proxima / Anterior page through the last search, otherwise a new search
    ''' for the text starts on its first page. The wait indicator covers the results until Conclui_Pesquisar
    ''' handles the end of the search; a search asked while one runs is ignored. A new search that finds nothing
    ''' looks up the recent items, unless Ignorar_Recentes (a search for a recent item itself).
    ''' </summary>
    Protected Overridable Sub Pesquisar(Optional Texto_Buscar As String = "", Optional Proxima As Boolean = False, Optional Anterior As Boolean = False, Optional Ignorar_Recentes As Boolean = False)
        If _Executando Then Exit Sub
        _Executando = True

        Call Ocultar_Tela_Sem_Registro()
        Call Exibir_Espera_Circular_Grid_Busca()

        If Quantidade_Pagina_Grid > 0 Then _Controlador.Qtde_Por_Pagina = Quantidade_Pagina_Grid

        If Proxima Then
            _Controlador.Proxima_Pagina()
        ElseIf Anterior Then
            _Controlador.Pagina_Anterior()
        Else
            _Controlador.Pesquisar(Texto_Buscar)

            If Not Ignorar_Recentes AndAlso Not _Controlador_Recentes Is Nothing AndAlso Not _Controlador.Lista_Tem_Registros Then
                _Texto_Nao_Localizado = Texto_Buscar
                Call Pesquisar_Recentes()
            End If
        End If
    End Sub

End Class
