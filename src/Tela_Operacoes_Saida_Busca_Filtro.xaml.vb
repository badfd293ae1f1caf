' A filter panel that finds its enclosing Tela_Busca_Simples in the visual tree and forwards its
' Gravar and Limpar button clicks to that screen's Controlador_Filtro_Saida. On first load, any
' toggle inside the panel that is checked or unchecked calls Reseta_7_Segundos on the parent's
' Buscar. Loading then runs an overridable grid setup hook.
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_Classe_Dados
Imports S9_Classes

Public Class Tela_Operacoes_Saida_Busca_Filtro
    Inherits System.Windows.Controls.UserControl

    Public Property Nao_Altera_Filtro As Boolean = False

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes)
        Get
            ' The lookup runs on every read, so it reflects the tree at call time.
            Return Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes))(Me, Nothing)
        End Get
    End Property

    Private Sub Tela_Operacoes_Saida_Busca_Filtro_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so handlers are added only
        ' once even if Loaded fires again.
        Static Atualizando As Boolean = False
        If Atualizando Then Exit Sub
        Atualizando = True

        ' Checked and Unchecked are routed events that bubble, so these two handlers cover every
        ' toggle button nested in the panel.
        Me.AddHandler(System.Windows.Controls.Primitives.ToggleButton.CheckedEvent, New System.Windows.RoutedEventHandler(Sub() Tela_Pai.Buscar.Reseta_7_Segundos()))
        Me.AddHandler(System.Windows.Controls.Primitives.ToggleButton.UncheckedEvent, New System.Windows.RoutedEventHandler(Sub() Tela_Pai.Buscar.Reseta_7_Segundos()))

        Inicializa_Grid_Tipos_Operacoes()
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Gravar.Click
        Me.Tela_Pai.Controlador.Controlador_Filtro_Saida.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Limpar.Click
        Me.Tela_Pai.Controlador.Controlador_Filtro_Saida.Limpa_Propriedades()
    End Sub

    ''' <summary>
    ''' Empty here, so nothing happens at load unless a derived class overrides it.
    ''' </summary>
    Protected Overridable Sub Inicializa_Grid_Tipos_Operacoes()

    End Sub
End Class
