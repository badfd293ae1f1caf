' Row of extra buttons for the price remarking search screen, whose one handler opens the XML
' import panel on top of the enclosing Tela_Busca_Simples. The parent screen is found by walking
' up the visual tree on first use and then cached, so this control must already sit inside that
' screen when Tela_Pai is read.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados

Partial Public Class UC_Remarcacao_Preco_Botoes_Adicionais
    Inherits UserControl
#Region "Propriedades"

    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Remarcacao_Precos, Remarcacao_Precos, S9_Classes.Classe_Remarcacao_Preco, Tela_Remarcacao_Preco)
    Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, Remarcacao_Precos, Remarcacao_Precos, S9_Classes.Classe_Remarcacao_Preco, Tela_Remarcacao_Preco)
        Get
            ' A Nothing result is not kept, so the tree search runs again on the next read until
            ' the parent is found.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Remarcacao_Precos, Remarcacao_Precos, S9_Classes.Classe_Remarcacao_Preco, Tela_Remarcacao_Preco))(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get

    End Property

#End Region
    Sub New()

        InitializeComponent()

    End Sub

    Private Sub B_Importal_XML_Preco_Click(sender As Object, e As RoutedEventArgs) Handles B_Importal_XML_Preco.Click
        Dim _UC As New UC_Remarcacao_Preco_Importar_XML
        _UC.Tela_Pai = Tela_Pai
        ' Gives the import panel the same parent, shows it within Tela_Raiz and Tela_Em_Si, and
        ' focuses its change-path button in the callback.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, , , , Sub() _UC.B_Alterar_Caminho.Focus())

    End Sub


End Class
