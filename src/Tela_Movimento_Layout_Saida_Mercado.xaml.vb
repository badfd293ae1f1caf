Imports S9_Classes
Imports S9_Ambiente.Enumerador
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Media
Imports JaltaRioControls
Imports JaltaRio_Boletos
Imports Xceed.Wpf.AvalonDock.Layout
Imports System.Windows.Markup
Imports S9_Email

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal, S9_Classes.ITEF_Envio_Nota, System.Windows.Markup.IComponentConnector

#Region "Variáveis"

    ''' <summary>
    ''' Plain field, not WithEvents. Events from this screen can only be observed through
    ''' AddHandler, and replacing the instance does not move existing subscriptions.
    ''' </summary>
    Private _Tela_Saidas_Configuracoes As Tela_Saidas_Configuracoes

    Protected _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs

#End Region

#Region "Propriedades"

    Protected Acao_Apos_Ticket As S9_Funcoes.Dialogo.CallBack_Opcional

    Protected _Ordem_Vendedor_Inicial As Integer

    Private _Editando As Boolean

    Protected _Animacao_Tamanho As System.Windows.Media.Animation.DoubleAnimation

    Protected _Mostrar_Confirmacao As Boolean

    Protected _Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento

#End Region

#Region "Propriedades de Configuração do tipo de Movimento"



#End Region

#Region "Variaveis de Controle de Logica"

    Private _Animando_Menu_Superior As Boolean

    Private _Altura_Anterior_Faixa_Grande As Double

    Private _Exibir_Detalhes_Cli_For As Boolean

    Private _Exibir_Detalhes_Operacao As Boolean

    Private _Exibir_Custo As Boolean

#End Region

#Region "Controles"

    ''' <summary>
    ''' These fields are filled in from the XAML markup when the component is connected through
    ''' IComponentConnector. Each one is Nothing until then, so no code may use them before the
    ''' markup has loaded. The names here and in the markup must stay in step.
    ''' </summary>
    Friend WithEvents TextBox_Prazo_Maximo_Reserva As JaltaRioControls.JaltaRioTextBoxNumerico
    Friend WithEvents Grid_Conteudo_Reservas As System.Windows.Controls.Grid
    Friend WithEvents Borda_Seta_Reservas_Abertas As System.Windows.Controls.Border
    Friend WithEvents Grid_Conteudo_Encomendas As System.Windows.Controls.Grid
    Friend WithEvents Borda_Seta_Encomendas_Abertas As System.Windows.Controls.Border
    Friend WithEvents Grid_Conteudo_Contas_Atrasadas As System.Windows.Controls.Grid
    Friend WithEvents Borda_Seta_Contas_Atrasadas As System.Windows.Controls.Border
    Friend WithEvents Grid_Conteudo_Limite_Credito As System.Windows.Controls.Grid
    Friend WithEvents Borda_Seta_Limite_Credito As System.Windows.Controls.Border
    Friend WithEvents Button_Troca_Cli_For As JaltaRioControls.JaltaRioButton
    Friend WithEvents B_Minimizar_Tela As JaltaRioControls.JaltaRioButton
    Friend WithEvents B_Maximizar_Tela As JaltaRioControls.JaltaRioButton
    Friend WithEvents Combo_Outras_Opcoes As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents Sincronizar_Base_Online As System.Windows.Controls.Border
    Friend WithEvents Item_Lancar_Componente_Industria As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Lancar_Componente_Industria As System.Windows.Controls.Border
    Friend WithEvents Item_Endereco_Entrega As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Endereco_Entrega As System.Windows.Controls.Border
    Friend WithEvents Item_Troca_Simplificada As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Troca_Simplificada As System.Windows.Controls.Border
    Friend WithEvents Item_Obs_Fiscais As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Item_Data_Acerto_Emprestimo As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Data_Acerto_Emprestimo As System.Windows.Controls.Border
    Friend WithEvents Item_Informacao_NFSe As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Item_Informacoes_Exportacao As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Informacoes_Exportacao As System.Windows.Controls.Border
    Friend WithEvents Item_Pedido_Venda_Entrega As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Pedido_Venda_Entrega As System.Windows.Controls.Border
    Friend WithEvents Item_Gerar_Etiquetas As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Gerar_Etiquetas As System.Windows.Controls.Border
    Friend WithEvents Item_Abrir_Reserva As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Abrir_Reserva As System.Windows.Controls.Border
    Friend WithEvents Item_Apagar_Movimento As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Apagar_Movimento As System.Windows.Controls.Border
    Friend WithEvents Item_Desefetivar_Movimento As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Desefetivar_Movimento As System.Windows.Controls.Border
    Friend WithEvents Item_Carne_Cod_Barras As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Carne_Cod_Barras As System.Windows.Controls.Border
    Friend WithEvents Item_Copiar_Saida As JaltaRioControls.JaltaRioComboBoxItem
    Friend WithEvents B_Copia_Saida As System.Windows.Controls.Border
    Friend WithEvents Item_Orcamento As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Border_Mais_Info_orcamento As System.Windows.Controls.Border
    Friend WithEvents Item_Transforma_Orcamento_Saida As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Transforma_Orcamento_Saida As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Mantem_Orcamento_Cria_Venda As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Mantem_Orcamento_Cria_Venda As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Transferencia As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Border_Mais_Info_transf As System.Windows.Controls.Border
    Friend WithEvents Item_Gerar_Arquivo_Transferencia As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Gerar_Arquivo_Transferencia As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Importar_Itens_Transferencia As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Importar_Itens_Transferencia As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Caixa As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Menu As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Border_Mais_Info As System.Windows.Controls.Border
    Friend WithEvents Item_Sangria As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Sangria As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Fechar_Dia As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Grupo_Prod_Serv As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Border_Mais_Info_Prod_Serv As System.Windows.Controls.Border
    Friend WithEvents Item_Lancar_Serie As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Lancar_Serie As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Lancar_Lote As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Lancar_Lote As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Importar_Itens As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents B_Importar_Itens As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Importar_Itens_OS As JaltaRioControls.JaltaRioMenuItem
    Friend WithEvents Importar_Itens_OS As System.Windows.Controls.TextBlock
    Friend WithEvents Item_Atalhos_Troca As System.Windows.Controls.ComboBoxItem
    Friend WithEvents Atalhos_Troca As System.Windows.Controls.Border
    Friend WithEvents Combo_NFe As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents B_NFe As System.Windows.Controls.Border

#End Region

End Class
