' Code-behind for a filter panel placed inside a simple-search screen, which it finds by walking
' up the visual tree. Checking or unchecking any toggle inside the panel calls the search's
' Reseta_7_Segundos, and the two buttons pass work to the parent controller's output filter.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes

Public Class Tela_Operacoes_Busca_Filtro

    ''' <summary>
    ''' The parent is looked up again on every access, so it is only reachable while the panel is in
    ''' that parent's tree.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes)
        Get
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes))(Me, Nothing)
        End Get
    End Property

    Private Sub Tela_Operacoes_Entrada_Busca_Filtro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so a repeated Loaded event
        ' cannot register the handlers twice.
        Static playerLoaded As Boolean = False
        If playerLoaded = True Then
            Exit Sub
        End If
        playerLoaded = True
        ' Checked and Unchecked events bubble up, so these handlers catch changes from every
        ' CheckBox or RadioButton inside the panel.
        Me.AddHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(Sub() Call New UiCallback(Sub() Me.Tela_Pai.Buscar.Reseta_7_Segundos()).Invoke()))
        Me.AddHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(Sub() Call New UiCallback(Sub() Me.Tela_Pai.Buscar.Reseta_7_Segundos()).Invoke()))
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Me.Tela_Pai.Controlador.Controlador_Filtro_Saida.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Me.Tela_Pai.Controlador.Controlador_Filtro_Saida.Limpa_Propriedades()
    End Sub
End Class
