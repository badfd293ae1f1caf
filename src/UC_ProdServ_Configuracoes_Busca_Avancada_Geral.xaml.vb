' Serves a settings panel of the advanced-search screen. The stock branch field's lookup button
' opens a search through the parent screen's configuration controller, and two help icons each
' open a popup. The parent screen is found anew by a visual-tree search on every access. Each
' popup is kept in a field so that a later click can check whether it is still open.
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Dados
Imports S9_DirtyChecker
Imports S9_Email
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Telas.Auxiliares
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

Public Class UC_ProdServ_Configuracoes_Busca_Avancada_Geral
    Public ReadOnly Property Tela_Pai As Tela_ProdServ_Configuracoes_Busca_Avancada
        Get
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_ProdServ_Configuracoes_Busca_Avancada)(Me, Nothing)
        End Get
    End Property

    Private Sub Filial_Estoque_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Estoque.Clicou_Lupa
        ' The search is seeded with the field's current text and uses "Nome" with a 150/50 margin.
        ' Tela_Pai is read three times, so the tree is searched three times.
        Tela_Pai.Controlador_Configuracoes.Detalhe_Filial_Estoque.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", _
                              Filial_Estoque, Nothing, Filial_Estoque.Text, Nothing, Nothing, Nothing, "Nome", _
                              Nothing, Nothing, New System.Windows.Thickness(150, 50, 150, 50), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    ''' <summary>
    ''' Holds the last price-table help popup between clicks so its Situacao can be checked.
    ''' </summary>
    Dim edm As Ajuda_Tab_Preco_Consulta1

    Private _Ajuda_Modo_Automatico As Ajuda_Modo_Automatico_Consulta1
    Private Sub B_Ajuda_Modo_Automatico_Consulta1_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Modo_Automatico_Consulta1.MouseUp
        ' A new help popup opens only when none exists or the last one was closed.
        If _Ajuda_Modo_Automatico Is Nothing OrElse _Ajuda_Modo_Automatico.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Modo_Automatico = New Ajuda_Modo_Automatico_Consulta1
            _Ajuda_Modo_Automatico.Mostrar(Me, B_Ajuda_Modo_Automatico_Consulta1)
        End If
    End Sub
    Private Sub B_Ajuda_Tab_Preco_Consulta1_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tab_Preco_Consulta1.MouseUp
        ' One help popup at a time: a new one opens only when none exists or the last was closed,
        ' so repeated clicks don't stack popups.
        If edm Is Nothing OrElse edm.Situacao = JaltaRioPopup_Situacao.Fechado Then
            edm = New Ajuda_Tab_Preco_Consulta1
            edm.Mostrar(Me,  B_Ajuda_Tab_Preco_Consulta1)
        End If
    End Sub

End Class 
