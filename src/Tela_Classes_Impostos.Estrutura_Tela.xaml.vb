' Binds the tax-class list and edit grids to the controller of a UC_Tela_Impostos_Menu parent, and
' binds the four action buttons to the user's ClasseImpostoVM permissions. Define_Tela_Pai must
' run before Loaded. If the parent is of another type nothing is bound and _Tela_Pai stays
' Nothing, so Tela_Carregada then skips tooltips and permissions.
Imports System.Threading.Tasks
Imports LanteDor.DirtyChecker

Partial Public Class Tela_Classes_Impostos
            Inherits System.Windows.Controls.UserControl
            Implements ITela_Edicao_Local, ITela_Pai_Menu_Fiscal

#Region "Implementação ITela_Edicao_Local"

    Dim _Processo_Task_Detalhe_Item_Pagos_Cta_pag As Task


    Private WithEvents _Tela_Pai As UC_Tela_Impostos_Menu
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        If TypeOf Tela_Pai Is UC_Tela_Impostos_Menu Then

            _Tela_Pai = Tela_Pai

            ' Both grids take the same controller object as DataContext, so any state it holds is
            ' seen by listing and editing alike.
            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Impostos
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Impostos


            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClasseImpostoVM
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClasseImpostoVM
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClasseImpostoVM
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClasseImpostoVM

        End If

    End Sub

    ''' <summary>
    ''' Shadows hides any inherited member with this name, so code in this class reaches this field
    ''' instead.
    ''' </summary>
    Shadows _Task_Carregando_Classes_Impostos As Task
    Shadows _Proximo_Cnpj_Fornec_Carregar_Classes_Impostos As Classe_Classe_Imposto

#End Region

#Region "Carregando Estrutura de Telas"

    Private WithEvents _Dialogo_Modal As Dialogo

    Private Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded


        ' Carrega Listagem
        ' Verificando se a tela foi carregada em Pessoas
        If _Tela_Pai IsNot Nothing Then

            ' Tooltip em campos
            Atribui_Tooltips()

            'Minhas permissões em tela
            Permissoes()

        End If

    End Sub

#End Region

End Class
