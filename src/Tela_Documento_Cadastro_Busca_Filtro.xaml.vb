' Code-behind for a filter panel hosted inside a document search screen, which it finds by walking
' up the visual tree. The Save and Clear buttons delegate to the parent's filter controller. The
' area search box opens a selection modal when its magnifier is clicked. On Tab, it moves focus to
' the parent's search button and commits the typed text to its binding.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente

#End Region

Public Class Tela_Documento_Cadastro_Busca_Filtro

#Region " Tela Pai "


    Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, View_Documentos, View_Documentos, Classe_Documentos, DocumentRegistrationScreen)
        Get
            ' The Static local caches the parent after the first successful lookup. While the
            ' lookup returns Nothing, every access searches the visual tree again.
            Static pai As Tela_Busca_Simples(Of S9DbContext, View_Documentos, View_Documentos, Classe_Documentos, DocumentRegistrationScreen)

            If pai Is Nothing Then
                pai = Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, View_Documentos, View_Documentos, Classe_Documentos, DocumentRegistrationScreen))(Me, Nothing)
            End If

            Return pai
        End Get
    End Property

#End Region

#Region " Eventos Click "

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        Try
            Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista_Sync()

        Catch ex As System.Exception
            ' Any save failure is reported through a modal dialog showing the exception message,
            ' so the exception does not propagate out of the click handler.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click

        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()

    End Sub

#End Region

#Region " Areas - Busca "

    Private Sub Busca_Area_Doc_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Area_Doc.Clicou_Lupa
        ' The box's current text is passed as the initial search term for the area selection.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Area.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Áreas - Busca", Tela_Pai.Buscar, Nothing, Busca_Area_Doc.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Tela_Pai.Buscar, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Busca_Area_Doc_KeyDown(sender As Object, e As KeyEventArgs) Handles Busca_Area_Doc.KeyDown

        ' The null check covers the case where the panel is not yet placed under the expected
        ' parent screen.
        If e.Key = Key.Tab AndAlso Tela_Pai IsNot Nothing Then
            Tela_Pai.Buscar.Focus()
            ' This explicitly pushes the typed text into the bound source property.
            Busca_Area_Doc.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        End If

    End Sub

#End Region

End Class
