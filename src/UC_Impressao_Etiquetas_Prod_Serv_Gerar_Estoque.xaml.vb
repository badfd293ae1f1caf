' Handles the lookup buttons of a filter panel that sits inside a
' Tela_Impressao_Etiquetas_Prod_Serv screen. Each handler reaches that screen through Tela_Pai and
' calls Selecionar on one of its controller's detail objects. It passes the box's current text and
' the next control in a fixed chain: filial, classe, subclasse, grupo, familia, then Data_Inicial.
' The parent screen is found through the visual tree and kept in _Tela_Pai, so the panel must
' already be inside that screen when a button is clicked.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Media.Animation

Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Telas.C_Recursos.Biblioteca_de_Cores
Imports S9_Funcoes
Imports S9_Telas.C_Recursos
Imports S9_Telas.Biblioteca_de_Mensagens
Imports S9_Telas.S9_Utilitarios_Tela
Imports System.ComponentModel
Imports S9_Ambiente
Imports S9_Telas.S9_Utilitarios
Imports S9_Telas.S9_Controles.Funcionalidades
Imports DocumentFormat.OpenXml.Vml
Imports DocumentFormat.OpenXml.Drawing.Diagrams
Imports S9_Telas.S9_Controles
Imports S9_Telas.S9_Validador
Imports S9_Utilitarios_Dados.Controlador_Detalhes
Imports System.Windows.Threading
Imports S9_Telas.S9_Externo.Modulo_SAT
Imports S9_Classes
Imports System.Drawing.Printing
Imports JaltaRio_Funcoes

Partial Public Class UC_Impressao_Etiquetas_Prod_Serv_Gerar_Estoque

#Region "Rotinas Físicas"
    ''' <summary>
    ''' Holds the enclosing screen and is filled on the first read of Tela_Pai.
    ''' </summary>
    Dim _Tela_Pai As Tela_Impressao_Etiquetas_Prod_Serv

#End Region

#Region "Rotinas de Tela"
    Public ReadOnly Property Tela_Pai As Tela_Impressao_Etiquetas_Prod_Serv
        Get
            ' When the tree search returns Nothing, nothing is kept, so the search runs again on
            ' each later read until the parent is found.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Impressao_Etiquetas_Prod_Serv)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
#End Region

    Private Sub Busca_Codigo_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Filial.Clicou_Lupa
        ' All five handlers pass the same arguments after the search text. Only the detail object,
        ' the title, the current box and the control after it differ.
        Tela_Pai.Controlador.Detalhe_Filiais.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Filiais - Busca", Busca_Codigo_Classe, Nothing, Busca_Codigo_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Codigo_Classe_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classes.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Classes - Busca", Busca_Codigo_Subclasse, Nothing, Busca_Codigo_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Codigo_Subclasse_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Subclasse.Clicou_Lupa
        ' Busca_Codigo_Grupo is passed as the control that follows the subclass box in the chain.
        Tela_Pai.Controlador.Detalhe_Subclasses.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Subclasses - Busca", Busca_Codigo_Grupo, Nothing, Busca_Codigo_Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Codigo_Grupo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Grupos - Busca", Busca_Codigo_Familia, Nothing, Busca_Codigo_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Codigo_Familia_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Familia.Clicou_Lupa
        ' This is the last link of the chain, so the control passed after the family box is the
        ' Data_Inicial field rather than another lookup box.
        Tela_Pai.Controlador.Detalhe_Familias.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Familias - Busca", Data_Inicial, Nothing, Busca_Codigo_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
End Class
