' A WPF user control serving as the filter panel of an advanced product and service search screen;
' its buttons delegate to a filter controller reached through the parent screen. The parent screen
' is located lazily through Tela_Pai, which also sets this control's DataContext to the parent's
' controller. Manufacturer code edits are committed to their binding source explicitly before
' focus moves to the parent's search control.
Imports System.Windows.Media.Animation
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Recursos
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_ProdServ_Busca_Avancada_Filtro_Consulta_2

    Private _Tela_Pai As Tela_Busca_ProdServ_Avancada

    Public Property Tela_Pai As Tela_Busca_ProdServ_Avancada

        Get
            ' The result is cached after the first successful lookup; if no ancestor is found,
            ' Nothing is returned and the search is repeated on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_ProdServ_Avancada)(Me)

                If _Tela_Pai IsNot Nothing Then
                    Me.DataContext = _Tela_Pai.Controlador
                End If
            End If

            Return _Tela_Pai

        End Get
        Set(value As Tela_Busca_ProdServ_Avancada)
            ' Assigning directly skips the tree lookup, so DataContext is not changed here.
            _Tela_Pai = value
        End Set
    End Property

#Region "BOTOES"

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        Try
            Me.Tela_Pai.Controlador.Controlador_Filtro_Busca_Avancada.Gravar_Lista()
        Catch ex As Exception
            ' The error is shown in a dialog tied to the parent's screens, with focus returned to
            ' the save button.
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao tentar gravar." & vbCrLf & vbCrLf & ex.Message, Botao_Focado:=Me.B_Gravar)
        End Try
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Me.Tela_Pai.Controlador.Controlador_Filtro_Busca_Avancada.Limpar_Propriedades()
    End Sub

    Private Sub Codigo_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Codigo_Fabricante.Clicou_Lupa

        ' The manufacturer selector is seeded with the typed code and limited to manufacturers
        ' whose Codigo is above zero; _Tela_Pai is already filled because Me.Tela_Pai is read
        ' first in this statement.
        Me.Tela_Pai.Controlador.Controlador_Filtro_Busca_Avancada.Detalhe_Fabricante.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Fabricantes - Busca",
                                                                                                 Me.Tela_Pai.Buscar, , Me.Codigo_Fabricante.Text, , Function(C As S9_Classe_Dados.Fabricantes) C.Codigo > 0,, "",,, , Me.Tela_Pai.Buscar,,,
                                                                                                 Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos, String)(Me.Tela_Pai.Nome_Estilo_Borda_Externa, True),, 0)

    End Sub

#End Region

    Private Sub Menu_Fabricante_Filtro_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Fabricante.SubmenuClosed
        ' Commits the typed code to the bound source explicitly, so the controller holds it
        ' whatever the binding's update trigger is.
        Me.Codigo_Fabricante.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Me.Tela_Pai.Buscar.Focus()
    End Sub

    Private Sub Codigo_Fabricante_KeyDown(sender As Object, e As KeyEventArgs) Handles Codigo_Fabricante.KeyDown

        ' Only Tab commits the code here; other keys leave the text to the binding's own trigger.
        If e.Key = Key.Tab Then
            Me.Codigo_Fabricante.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Me.Tela_Pai.Buscar.Focus()
        End If

    End Sub

    Private Popup_Ajuda_Filtro As Ajuda_Tipo_de_Filtro
    Private Sub B_Ajuda_Filtro_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filtro.Click


        ' A new help popup is created only when none exists or the previous one is closed, so
        ' repeated clicks do not open several.
        If Popup_Ajuda_Filtro Is Nothing OrElse Popup_Ajuda_Filtro.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Filtro = New Ajuda_Tipo_de_Filtro
            Popup_Ajuda_Filtro.Mostrar(Me, B_Ajuda_Filtro)
        End If


    End Sub
End Class
