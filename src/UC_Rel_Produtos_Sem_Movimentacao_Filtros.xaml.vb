' Code-behind for a filter panel made of search fields, each of which opens a lookup when its
' magnifier is clicked. The panel finds its owning Tela_Rel_Produtos_Sem_Movimentacao by walking
' up the visual tree and caches it. Every handler takes that screen's Controlador, root screen and
' Tela_Em_Si from it and calls a Selecionar on the matching Detalhe object. Each call passes the
' field's current text and the field itself, plus the next field in a fixed chain: Fabricante,
' Classe, SubClasse, Grupo, Familia, Pesquisa1, Pesquisa2, Pesquisa3.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class UC_Rel_Produtos_Sem_Movimentacao_Filtros

#Region "Variáveis"
    ''' <summary>
    ''' Cache for the owning screen, filled on first read of Tela_Pai or set directly by the caller.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Produtos_Sem_Movimentacao
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Every lookup handler below reads this, so the control must sit inside a
    ''' Tela_Rel_Produtos_Sem_Movimentacao or have the property assigned before a magnifier is
    ''' clicked.
    ''' </summary>
    Public Property Tela_Pai() As Tela_Rel_Produtos_Sem_Movimentacao
        Get
            If _Tela_Pai Is Nothing Then
                ' The ancestor search runs only while the cache is Nothing, so a failed search is
                ' retried on the next read rather than stored.
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Produtos_Sem_Movimentacao)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Rel_Produtos_Sem_Movimentacao)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Funções - Internas"
#End Region

#Region "Funções - Públicas"
#End Region

#Region "Funções - Friends"
#End Region

#Region "Funções - Private"
#End Region

#Region "Funções - Protected"
#End Region

#Region "Funções - Sender"
#End Region

#Region "Funções - Protected Overrides"
#End Region

#Region "Funções - Overloads"
#End Region

#Region "Funções - Shared"
#End Region

#Region "Eventos - Friends"
#End Region

#Region "Eventos - Private"
#End Region

#Region "Eventos - Protected"
#End Region

    ''' <summary>
    ''' The lookup gets "Fabricantes - Busca" as its title and the typed text as its starting value.
    ''' Busca_Classe is passed as the next field, and Busca_Fabricante is passed as the field
    ''' itself.
    ''' </summary>
    Private Sub Busca_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fabricante.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Busca_Classe, Nothing, Busca_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Fabricante, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_ClasseClicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa
        ' Same argument pattern as the Fabricante lookup, shifted one step along the chain so that
        ' Busca_SubClasse follows.
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Busca_SubClasse, Nothing, Busca_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Classe, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Busca_Grupo, Nothing, Busca_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_SubClasse, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Busca_Familia, Nothing, Busca_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Grupo, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Pesquisa1, Nothing, Busca_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Familia, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' For the three Pesquisa fields the title is built from the Controlador's label, so a
        ' label of "Cor" would give "Cor - Busca".
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Text_Pesquisa1, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Text_Pesquisa2, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' Being the last field in the chain, Text_Pesquisa3 is passed both as the following field
        ' and as the field itself.
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Text_Pesquisa3, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

End Class
