' Filter panel for an operations search screen, found through the visual tree, that passes its
' buttons to the parent's entry-filter controller. On first load it links toggle changes to the
' parent's search timer, then runs a grid setup hook.
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Data.Entity
Imports S9_Funcoes.Rotinas_Gerais

Public Class Tela_Operacoes_Entrada_Busca_Filtro

    Property Nao_Altera_Filtro As Boolean = False

    ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes)
        Get
            Return Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes))(Me, Nothing)
        End Get
    End Property

    Private Sub Tela_Operacoes_Entrada_Busca_Filtro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the control is re-attached, so this per-instance flag stops
        ' the handlers from being added twice.
        Static jafoi As Boolean = False
        If jafoi Then Exit Sub
        jafoi = True

        ' Checked and Unchecked bubble up, so any checkbox or radio button inside this panel
        ' restarts the parent's search delay.
        Me.AddHandler(System.Windows.Controls.Primitives.ToggleButton.CheckedEvent, New RoutedEventHandler(Sub() Tela_Pai.Buscar.Reseta_7_Segundos()))
        Me.AddHandler(System.Windows.Controls.Primitives.ToggleButton.UncheckedEvent, New RoutedEventHandler(Sub() Tela_Pai.Buscar.Reseta_7_Segundos()))

        Inicializa_Grid_Tipos_Operacoes()

    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Tela_Pai.Controlador.Controlador_Filtro_Entrada.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Tela_Pai.Controlador.Controlador_Filtro_Entrada.Limpa_Propriedades()
    End Sub

    ''' <summary>
    ''' Empty by default so subclasses can fill the operation types grid.
    ''' </summary>
    Protected Overridable Sub Inicializa_Grid_Tipos_Operacoes()
    End Sub

End Class
