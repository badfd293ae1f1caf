' Hosts the credit search and the remaining-value help button within a client notebook
' configuration screen, which it finds by walking up the visual tree. Clicking the help button
' opens a popup unless one is already open. Clicking the search magnifier asks the parent's
' controller to open a level-3 chart-of-accounts selection, overlaid on the parent's root grid and
' seeded with the box's current text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Ambiente.Ambiente

''' <summary>
''' Interação lógica para UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno_Geral.xaml
''' </summary>
Partial Public Class UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno_Geral
    Inherits UserControl

    Private ReadOnly Property Tela_Pai As UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno
        Get
            ' Static in an instance property keeps one value per control, so the tree walk stops
            ' once the parent is found and repeats while it is still Nothing.
            Static aParent As UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno

            If aParent Is Nothing Then aParent = JaltaRio_Funcoes. _
                                                    Arvore_Visual. _
                                                    Localiza_Visual_Parent(Of UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno)(Me,
                                                                                                                       Nothing)
            Return aParent
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            ' Requires the control to sit inside that parent in the visual tree; otherwise
            ' Tela_Pai returns Nothing here.
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property

#Region "Variáveis / Propriedades"

    Private Tela_Ajuda_Valor_Restante As Ajuda_Conta_Cliente_Caderno_Valor_Restante

#End Region

#Region "Eventos"

    Private Sub B_Ajuda_Valor_Restante_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Valor_Restante.MouseUp
        ' Creating a popup only when none exists or the last one is closed keeps repeated clicks
        ' from stacking popups.
        If Tela_Ajuda_Valor_Restante Is Nothing OrElse Tela_Ajuda_Valor_Restante.Situacao = JaltaRioPopup_Situacao.IsFechado Then
            Tela_Ajuda_Valor_Restante = New Ajuda_Conta_Cliente_Caderno_Valor_Restante
            Tela_Ajuda_Valor_Restante.Mostrar(Me, B_Ajuda_Valor_Restante, Nothing)
        End If
    End Sub

    Private Sub Busca_Credito_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Credito.Clicou_Lupa
        Tela_Pai.Controlador_Configuracao. _
                Detalhe_Plano_Contas3_RecDesp. _
                    Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                               Busca_Credito, Nothing, Busca_Credito.Text,
                               Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(),
                               Busca_Credito, False, False, Estilo_Borda_Fundo_Modulos.Financeiro,
                               Nothing, 0, True, True, True, "")
        Busca_Credito.Reseta_7_Segundos()
    End Sub

#End Region

End Class
