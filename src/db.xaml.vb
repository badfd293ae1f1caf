' Holds typed references to the WPF controls of AccountEntryScreen, a screen derived from
' JaltaRioTela_Acoplavel, grouped in nested regions for header, body, footer, buttons and menu.
' Every field is declared Friend WithEvents, so any Handles clause in this partial class follows
' the field: when a field is reassigned, Visual Basic detaches those handlers from the old control
' and attaches them to the new one. Each field holds Nothing until it is assigned, so code that
' reads them must run after that assignment.
Imports JaltaRioControls
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Imports S9_Classes


Partial Public Class AccountEntryScreen

  Inherits JaltaRioTela_Acoplavel

#Region "Janela"

#Region "Controles"

#Region "Cabeçalho"

  ''' <summary>
  ''' These seven header fields are typed as ContentControl rather than a specific control, so any
  ''' content can be placed in them without changing the declaration.
  ''' </summary>
  Friend WithEvents Aba_Sit_Expandida_Renegociado As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Depositado As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Descontado As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Repassado As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Custodiado As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Descontado_Baixado As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Cheque_Terc As ContentControl

  ''' <summary>
  ''' These three ContentControl fields are grouped apart from the seven above by a blank line, but
  ''' they share the same type and header region.
  ''' </summary>
  Friend WithEvents Aba_Sit_Expandida_Sequencia As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Nota As ContentControl
  Friend WithEvents Aba_Sit_Expandida_Cupom_Fiscal As ContentControl

#End Region

#Region "Corpo"

  ''' <summary>
  ''' Grid_Meio is declared in the body region that holds both the left and central columns.
  ''' </summary>
  Friend WithEvents Grid_Meio As Grid

#Region "Coluna Esquerda"


  ''' <summary>
  ''' Slider_Menu is a JaltaRioSlider, and the three JaltaRioSliderItem fields below (Aba_Geral,
  ''' Aba_Adicionais, Aba_Cobranca) are declared in the same left-column region.
  ''' </summary>
  Friend WithEvents Slider_Menu As JaltaRioSlider

  Friend WithEvents Aba_Geral As JaltaRioSliderItem
  Friend WithEvents Aba_Adicionais As JaltaRioSliderItem

#Region "Adicionais"


  ''' <summary>
  ''' Lancamento_Adicionais is typed as the user control
  ''' UC_Contas_Pagar_Receber_Lancamento_Adicionais rather than a generic container.
  ''' </summary>
  Friend WithEvents Lancamento_Adicionais As UC_Contas_Pagar_Receber_Lancamento_Adicionais

#End Region

  Friend WithEvents Aba_Cobranca As JaltaRioSliderItem

#End Region

#Region "Coluna Central"

  ''' <summary>
  ''' Grid_Host is the only field in the central-column region.
  ''' </summary>
  Friend WithEvents Grid_Host As Grid

#End Region

#End Region

#Region "Rodape"

  ''' <summary>
  ''' The footer region holds Grid_Rodape and Grid_Controle_Altura.
  ''' </summary>
  Friend WithEvents Grid_Rodape As Grid
  Friend WithEvents Grid_Controle_Altura As Grid


#Region "Coluna Esquerda"


#Region "Busca Geral"


#Region "Buscando Todos"

  ''' <summary>
  ''' Grid_Busca_Geral and the three RowDefinition fields are declared together, so code can reach
  ''' the row definitions directly.
  ''' </summary>
  Friend WithEvents Grid_Busca_Geral As Grid
  Friend WithEvents Tamanho_Linha_0 As RowDefinition
  Friend WithEvents Tamanho_Linha_1 As RowDefinition
  Friend WithEvents Tamanho_Linha_3 As RowDefinition
  ''' <summary>
  ''' The type is qualified as Primitives.ToggleButton even though
  ''' System.Windows.Controls.Primitives is already imported.
  ''' </summary>
  Friend WithEvents ToggleButton_Busca As Primitives.ToggleButton
  Friend WithEvents Ajuda_Resultados As TextBlock

#End Region

#End Region

  Friend WithEvents Separador_Resultados As Border

  ''' <summary>
  ''' DataGrid_Resultados is a JaltaRioDataGrid, and every column field below uses a
  ''' JaltaRioDataGridColuna_* type: Botao, Texto, DataHora, Numerica or Template.
  ''' </summary>
  Friend WithEvents DataGrid_Resultados As JaltaRioDataGrid
  Friend WithEvents Coluna_Cli_For As JaltaRioDataGridColuna_Botao
  Friend WithEvents Coluna_Descricao As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Emissao As JaltaRioDataGridColuna_DataHora
  Friend WithEvents Coluna_Vencimento_Somente_Leitura As JaltaRioDataGridColuna_DataHora
  ''' <summary>
  ''' Coluna_Vencimento_Somente_Leitura is declared as a date-time column, while this one is a
  ''' template column.
  ''' </summary>
  Friend WithEvents Coluna_Vencimento_Editavel As JaltaRioDataGridColuna_Template

  Friend WithEvents Coluna_Competencia As JaltaRioDataGridColuna_DataHora
  Friend WithEvents Coluna_Valor As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Desconto As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Juro As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Multa As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Taxa_Protesto As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Ajuste As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Total As JaltaRioDataGridColuna_Numerica

  ''' <summary>
  ''' These three column fields are separated from the numeric group above by a blank line.
  ''' </summary>
  Friend WithEvents Coluna_Valor_RecPag As JaltaRioDataGridColuna_Numerica
  Friend WithEvents Coluna_Data As JaltaRioDataGridColuna_DataHora
  Friend WithEvents Coluna_Data_Efeticao As JaltaRioDataGridColuna_DataHora

  Friend WithEvents Coluna_Carne As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Nosso_Numero As JaltaRioDataGridColuna_Texto

  Friend WithEvents Coluna_Numero_Cheque As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Banco_Cheque As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Agencia_Cheque As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Praca_Cheque As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Terceiro_Cheque As JaltaRioDataGridColuna_Texto

  Friend WithEvents Coluna_Numero_Cartao As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Administradora As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Bandeira As JaltaRioDataGridColuna_Texto

  Friend WithEvents Coluna_Lote As JaltaRioDataGridColuna_Texto

  Friend WithEvents Coluna_Sequencia As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Nota As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Cupom As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Taxa As JaltaRioDataGridColuna_Numerica


  ''' <summary>
  ''' Coluna_Fornecedor_Custodia_Desconto is a button column, like Coluna_Cli_For.
  ''' </summary>
  Friend WithEvents Coluna_Conta_Custodia_Desconto As JaltaRioDataGridColuna_Texto
  Friend WithEvents Coluna_Fornecedor_Custodia_Desconto As JaltaRioDataGridColuna_Botao

  ''' <summary>
  ''' These five columns are template columns, as is Coluna_Vencimento_Editavel.
  ''' </summary>
  Friend WithEvents Coluna_Caixa As JaltaRioDataGridColuna_Template
  Friend WithEvents Coluna_Filial As JaltaRioDataGridColuna_Template
  Friend WithEvents Coluna_Plano_Contas3 As JaltaRioDataGridColuna_Template
  Friend WithEvents Coluna_Centro_Custo As JaltaRioDataGridColuna_Template
  Friend WithEvents Coluna_Tipo_Recebido_Pago As JaltaRioDataGridColuna_Template

#End Region

#Region "Botões"

  Friend WithEvents Grid_Margem_Botoes As Grid
  ''' <summary>
  ''' B_Gravar is the only button typed as JaltaRioButton_Gravar; the other seven use
  ''' JaltaRioButton.
  ''' </summary>
  Friend WithEvents B_Gravar As JaltaRioButton_Gravar
  Friend WithEvents B_Novo As JaltaRioButton
  Friend WithEvents B_Buscar As JaltaRioButton
  Friend WithEvents B_Correcao As JaltaRioButton
  Friend WithEvents B_Desefetivar As JaltaRioButton
  Friend WithEvents B_Apagar As JaltaRioButton
  Friend WithEvents B_Cheques As JaltaRioButton
  Friend WithEvents B_Voltar As JaltaRioButton

#End Region

#Region "Menu"

  ''' <summary>
  ''' Menu_Opcoes is a plain WPF Menu, while its items use JaltaRioMenuItem.
  ''' </summary>
  Friend WithEvents Menu_Opcoes As Menu
  Friend WithEvents MenuItem_Opcoes As JaltaRioMenuItem
  Friend WithEvents Menu_Configurar_Tela As JaltaRioMenuItem

#End Region

#End Region

#End Region

#End Region


End Class
