' Gives the fiscal document panel access to its enclosing UC_Entrega_Conhecimento_Frete and,
' through it, the movement controller. It opens the CFOP lookup and, while Label_Modelo is pinned,
' keeps the Modelo value when the document line changes. Call Guarda_Dados_Persistentes before
' Retorna_Dados_Persistentes.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados.Ambiente
Imports S9_Funcoes.Funcoes
Imports JaltaRioControls
Imports sl = System.Linq
Imports fe = System.Windows.FrameworkElement
Imports fc = System.Windows.FocusManager

Partial Public Class UC_Entrega_Conhecimento_Frete_NF

    ''' <summary>
    ''' Holds the Modelo value saved by Guarda_Dados_Persistentes. It stays Nothing until that
    ''' method runs with the label pinned.
    ''' </summary>
    Private Aux_Modelo As String

    Public ReadOnly Property Tela_Pai() As UC_Entrega_Conhecimento_Frete
        Get
            ' Searches up the visual tree on every read, so the result depends on where the
            ' control currently sits.
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Entrega_Conhecimento_Frete)(Me, Nothing)
        End Get
    End Property

    Public ReadOnly Property Controlador() As Classe_Movimento
        Get
            ' Goes up two levels, through Tela_Pai and then its own Tela_Pai.
            Return Tela_Pai.Tela_Pai.Controlador_Movimento
        End Get
    End Property

    Private Sub Busca_CFOP_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_CFOP.Clicou_Lupa
        ' Opens the CFOP selection using the text already typed in Busca_CFOP.
        Controlador.Controlador_Conhecimentos_Frete.Detalhe_CFOP.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "CFOP - Busca", Busca_CFOP, Nothing, Busca_CFOP.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(150, 75, 150, 75), Busca_CFOP, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Public Sub Guarda_Dados_Persistentes()
        If Label_Modelo.Pinado Then
            Aux_Modelo = Controlador.Controlador_Conhecimentos_Frete.Controlador_Documentos_Fiscais.Linha.Modelo
        End If
    End Sub

    Public Sub Retorna_Dados_Persistentes()
        If Label_Modelo.Pinado Then
            Controlador.Controlador_Conhecimentos_Frete.Controlador_Documentos_Fiscais.Linha.Modelo = Aux_Modelo
        End If
    End Sub

End Class
