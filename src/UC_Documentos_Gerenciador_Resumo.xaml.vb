' A summary panel of the documents manager whose refresh button asks the enclosing manager
' screen's controller to reload the summary data.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls

Public Class UC_Documentos_Gerenciador_Resumo
    Inherits UserControl
    Dim _Espera_Circular_Pesquisa As Espera_Circular

    Public ReadOnly Property Tela_Pai As Tela_Documentos_Gerenciador
        Get
            Static _Tela_Pai As Tela_Documentos_Gerenciador

            ' The parent is found by walking up the visual tree and kept in a Static local; while
            ' none is found, the walk repeats on each access.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Documentos_Gerenciador)(Me, Nothing)

            Return _Tela_Pai
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Marked Async but awaits nothing, so the reload runs synchronously within the click.
    ''' </summary>
    Private Async Sub Atualizar_Resumo()
        Tela_Pai.Controlador.Carrega_Dados_Resumo()
    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        Atualizar_Resumo()
    End Sub

End Class
