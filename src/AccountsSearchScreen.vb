Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports JaltaRioControls
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Partial Public Class AccountsSearchScreen
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Eventos"
    ''' <summary>
    ''' Evento disparado quando a Pesquisa foi concluída, executando a busca.
    ''' </summary>
    Public Event Concluiu_Pesquisa As Concluiu_PesquisaEventHandler

    ''' <summary>
    ''' Evento disparado quando a Pesquisa foi cancelada.
    ''' </summary>
    Public Event Cancelou_Pesquisa As Cancelou_PesquisaEventHandler
#End Region

#Region "Atributos"

    ''' <summary>
    ''' Grid principal atrelada a tela. Responsável pelo show da tela no sistema.
    ''' </summary>
    Private _Tela_Raiz_Pai As Grid

    ''' <summary>
    ''' Grid principal da tela.
    ''' </summary>
    Private _Tela_Em_Si_Pai As Grid

    ''' <summary>
    ''' Indica o estado da tela, se ela foi fechada automaticamente ou não.
    ''' </summary>
    Private _Fechar_Automatico As Boolean

    ''' <summary>
    ''' Referência para o Verificador de Permissão
    ''' </summary>
    Private _Verifica_Permissao_Tela_Configuracao As IVerifica_Permissao_Tela_Configuracao_Busca

    ''' <summary>
    ''' Diz respeito ao Tipo da Conta: Receber, Pagar, Ambos
    ''' </summary>
    Private _Tipo_Rec_Pag As Pagar_Receber

    ''' <summary>
    ''' Indica que estamos marcando item
    ''' </summary>
    Private _Marcando_Item As Boolean

    ''' <summary>
    ''' Indica que estamos marcando grupo
    ''' </summary>
    Private _Marcando_Grupo As Boolean

    ''' <summary>
    ''' Indica que estamos controlando o expander
    ''' </summary>
    Private _Controle_Expander As Boolean

    ''' <summary>
    ''' Bindings on this control's own properties refresh only when this event is raised with
    ''' the matching property name. Raising it with an empty or Nothing name tells WPF that
    ''' every property changed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub Envia_Propriedade_Alterada(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Campo interno utilizado para tratar o datacontext desta classe.
    ''' </summary>
    Friend WithEvents Tela_Financeiro_Contas_Busca_v2 As AccountsSearchScreen

#End Region

#Region "Controles"


#Region "Tipo_Parcelas"





#End Region

#Region "Situação"




#End Region

#Region "Filial"

#End Region

#Region "Opções"


#End Region

#Region "Cliente"

#End Region

#Region "Vendedor"


#End Region

#Region "Descricao"

#End Region

#Region "Caixa"

#End Region

#Region "Valor"
#End Region

#Region "Vencimento"
#End Region

#Region "Emissão"

#End Region


#Region "Quitacao"

#End Region

#Region "Nota Fiscal"
#End Region

#Region "Cupom Fiscal"
#End Region

#Region "Sequencia"
#End Region

#Region "Nosso Numero"

#End Region

#Region "Numero do Cartão"
#End Region

#Region "Numero do Cheque"
#End Region

#Region "Parcela"
#End Region

#Region "Protestado"
#End Region

#Region "Administradora do Cartão"

#End Region

#Region "Bandeira"
#End Region

#Region "Lote do Cartão"
    ''' <summary>
    ''' In this group the word order is reversed: Check_Cartao_Lote and Grid_Cartao_Lote sit
    ''' under Grid_Geral_Lote_Cartao.
    ''' </summary>
#End Region

#Region "Conta Bancaria"
#End Region

#Region "Plano de Contas"
#End Region

#Region "Centro de Custos"
#End Region

#Region "Competencia"
#End Region

#Region "Conta"
    ''' <summary>
    ''' In this group the checkbox is named Check_Tipo_Conta to match its container, while the
    ''' combo box itself is Tipo_Conta.
    ''' </summary>

    ''' <summary>
    ''' Because these items are held as fields, code can compare Tipo_Conta.SelectedItem with
    ''' them by reference rather than by their displayed text.
    ''' </summary>

#End Region

#Region "Banco"
#End Region

#Region "Fornecedor da Custódia"
#End Region

#End Region

    ''' <summary>
    ''' A Boolean field starts as False until it is set.
    ''' </summary>
    Private IsRefreshPending As Boolean
    ''' <summary>
    ''' This field is Nothing until assigned, so any read of it before assignment has to allow
    ''' for that.
    ''' </summary>
    Private RenegotiatedOnlyHelp As Ajuda_Somente_Renegociados
End Class
