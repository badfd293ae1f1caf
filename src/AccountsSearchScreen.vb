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

    ''' <summary>
    ''' WithEvents turns each field below into a property. Assigning a new control moves any
    ''' Handles-clause handlers onto it, and assigning Nothing detaches them, so replacing a
    ''' control through its field keeps the handlers wired to the current instance.
    ''' </summary>
    Friend WithEvents Tela_Raiz_Contas_Rec_Busca As Grid
    Friend WithEvents Tela_Em_Si_Contas_Rec_Busca As Grid
    Friend WithEvents Titulo As TextBlock

#Region "Tipo_Parcelas"

    Friend WithEvents Grid_Esquerdo As Grid

    Friend WithEvents Tipo_Parcelas As Grid

    ''' <summary>
    ''' Each payment-form checkbox in this region has a _Permite_Formas_Pagamento_ flag with the
    ''' same suffix. Each group radio button has a _Permite_Forma_Grupo_ flag with the same
    ''' suffix.
    ''' </summary>
    Friend WithEvents Grupo_Parcelamentos As JaltaRioRadioButton
    Friend WithEvents Formas_Pagamento_Boleto As JaltaRioCheckBox
    Friend WithEvents Formas_Pagamento_Carne As JaltaRioCheckBox
    Friend WithEvents B_Carne As JaltaRioButton
    Friend WithEvents Formas_Pagamento_Carteira As JaltaRioCheckBox

    Friend WithEvents Grupo_Cartoes As JaltaRioRadioButton
    Friend WithEvents Formas_Pagamento_Cartao_Credito As JaltaRioCheckBox
    Friend WithEvents Formas_Pagamento_Cartao_Debito As JaltaRioCheckBox
    ''' <summary>
    ''' The permission flag paired with this checkbox is named
    ''' _Permite_Formas_Pagamento_Cartao_Convenio, with a Cartao_ segment that this control's
    ''' name lacks.
    ''' </summary>
    Friend WithEvents Formas_Pagamento_Convenio As JaltaRioCheckBox
    Friend WithEvents Grupo_Cheques As JaltaRioRadioButton
    Friend WithEvents B_Cheque As JaltaRioButton

#End Region

#Region "Situação"

    Friend WithEvents Grid_Geral_Situacao As Grid

    ''' <summary>
    ''' The ten situation checkboxes are spread over Primeiro_Conteudo, Segundo_Conteudo and
    ''' Terceiro_Conteudo. Each has a _Permite_ flag with the same suffix, except Renegociado,
    ''' whose flag is _Permite_Somente_Renegociados.
    ''' </summary>
    Friend WithEvents Valor_Situacoes As Grid
    Friend WithEvents Primeiro_Conteudo As Grid
    Friend WithEvents Valor_Situacoes_Quitado As JaltaRioCheckBox
    Friend WithEvents Valor_Situacoes_Cancelado As JaltaRioCheckBox

    ''' <summary>
    ''' Declared as a StackPanel despite the Grid_ prefix, so Grid-only members such as row and
    ''' column definitions are not available on it.
    ''' </summary>
    Friend WithEvents Grid_Somente_Renegociado As StackPanel
    Friend WithEvents Valor_Situacoes_Renegociado As JaltaRioCheckBox
    Friend WithEvents B_Ajuda_Somente_Renegociados As ContentControl
    Friend WithEvents Segundo_Conteudo As Grid
    Friend WithEvents Valor_Situacoes_Devolvido As JaltaRioCheckBox
    Friend WithEvents Valor_Situacoes_Custodiado As JaltaRioCheckBox
    Friend WithEvents Valor_Situacoes_Depositado As JaltaRioCheckBox
    Friend WithEvents Terceiro_Conteudo As Grid
    Friend WithEvents Valor_Situacoes_Repassado As JaltaRioCheckBox
    Friend WithEvents Valor_Situacoes_Descontado As JaltaRioCheckBox
    Friend WithEvents Valor_Situacoes_Descontado_Baixado As JaltaRioCheckBox

#End Region

#Region "Filial"

    ''' <summary>
    ''' Unlike the lookups below, Filial has no Check_ box and no Grid_Geral_ container declared
    ''' here.
    ''' </summary>
    Friend WithEvents Filial_Busca As JaltaRioTextBox
    Friend WithEvents Filial_Nome As JaltaRioTextBox
#End Region

#Region "Opções"

    Friend WithEvents Grid_Opcoes_Fixas As Grid
    Friend WithEvents Grid_Opcoes_Gerais As Grid
    Friend WithEvents Expandir As JaltaRioExpander

#End Region

#Region "Cliente"
    ''' <summary>
    ''' Each optional filter below follows one pattern: a Grid_Geral_ container holds a Check_
    ''' box and a Grid_ that holds the filter's inputs. A lookup filter has a _Busca field
    ''' paired with a _Nome field.
    ''' </summary>
    Friend WithEvents Grid_Geral As Grid
    Friend WithEvents Grid_Geral_Cliente As Grid
    Friend WithEvents Check_Cliente As JaltaRioCheckBox
    Friend WithEvents Grid_Cliente As Grid
    ''' <summary>
    ''' The customer lookup field _Pesquisa_Cliente is declared over Cli_For, the same type it
    ''' uses for suppliers.
    ''' </summary>
    Friend WithEvents Cliente_Busca As JaltaRioTextBox
    Friend WithEvents Cliente_Nome As JaltaRioTextBox

#End Region

#Region "Vendedor"

    Friend WithEvents Grid_Geral_Vendedor As Grid
    Friend WithEvents Check_Vendedor As JaltaRioCheckBox
    Friend WithEvents Grid_Vendedor As Grid
    ''' <summary>
    ''' The seller lookup field _Pesquisa_Vendedor is declared over Funcionarios.
    ''' </summary>
    Friend WithEvents Vendedor_Busca As JaltaRioTextBox
    Friend WithEvents Vendedor_Nome As JaltaRioTextBox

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
