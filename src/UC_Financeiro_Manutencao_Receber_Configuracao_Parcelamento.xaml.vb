' Opens a search for level-3 chart-of-accounts entries when the magnifier on the installment
' account field is clicked, handing the work to a controller owned by the enclosing configuration
' screen. That screen is found from this control's position in the visual tree on first use and
' cached in _Tela_Pai, and its root grid and Tela_Em_Si go to the search along with the search box
' and its current text. Every click depends on that enclosing screen being found.
Imports S9_Utilitarios_Dados.Classe_Utilitarios
Imports System.Data.EntityClient.EntityConnection
Imports System.Data.Linq
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Math
Imports System.Windows.Interop
Imports System.Windows.Forms
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports JaltaRioControls

Public Class UC_Financeiro_Manutencao_Receber_Configuracao_Parcelamento


    ''' <summary>
    ''' Looks up the enclosing configuration screen on first access and reuses it afterwards. A
    ''' failed lookup leaves the cache Nothing, so the next access searches again. Once a screen is
    ''' found, it is never looked up again, even if this control is later moved.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As UC_Financeiro_Manutencao_Receber_Configuracao

        Get

            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Financeiro_Manutencao_Receber_Configuracao)(Me)
            End If

            Return _Tela_Pai

        End Get

    End Property
    ''' <summary>
    ''' Cache behind Tela_Pai; read it through the property so the lazy lookup runs.
    ''' </summary>
    Dim _Tela_Pai As UC_Financeiro_Manutencao_Receber_Configuracao

    ''' <summary>
    ''' Relies on Tela_Pai, so it throws a NullReferenceException when no enclosing screen has been
    ''' found.
    ''' </summary>
    Private ReadOnly Property Tela_Raiz_Pai As System.Windows.Controls.Grid
        Get
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property

    ''' <summary>
    ''' Gets all context at click time from the enclosing screen: the controller's level-3
    ''' installment detail, the root grid and Tela_Em_Si. The current Text of the search box is
    ''' passed so the search starts from what the user typed. The search box itself is passed in two
    ''' argument positions.
    ''' </summary>
    Private Sub Plano_Contas_Parcelamento_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano_Contas_Parcelamento_Busca.Clicou_Lupa

        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Parcelamento.Selecionar(Tela_Raiz_Pai, _
                                                                                                     Tela_Pai.Tela_Em_Si, _
                                                                                                     "Planos de Contas Nível 3 - Busca", _
                                                                                                     Plano_Contas_Parcelamento_Busca, _
                                                                                                     Nothing, _
                                                                                                     Plano_Contas_Parcelamento_Busca.Text, _
                                                                                                     Nothing, _
                                                                                                     Nothing, _
                                                                                                     Nothing, _
                                                                                                     "", _
                                                                                                     Nothing, _
                                                                                                     Nothing, _
                                                                                                     Nothing, _
                                                                                                     Plano_Contas_Parcelamento_Busca, _
                                                                                                     False, _
                                                                                                     False, _
                                                                                                     S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, _
                                                                                                     Nothing, _
                                                                                                     0, _
                                                                                                     True, _
                                                                                                     True, _
                                                                                                     True, _
                                                                                                     "")

    End Sub
End Class
