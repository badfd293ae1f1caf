Imports System.ComponentModel
Imports System.Windows.Controls
Imports S9_Classes
Imports System.Windows
Imports S9_Funcoes
Imports S9_Recursos
Imports System.Printing
Imports S9_Classe_Dados
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports System.Deployment.Application
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports S9_Excecao
Imports S9_Ambiente
Imports JaltaRioControls
Imports S9_DirtyChecker

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal

    ''' <summary>
    ''' These are WithEvents fields. Assigning a new object to any of them moves every
    ''' Handles-clause handler from the old object to the new one, and assigning Nothing stops those
    ''' handlers. The fields are Public, so code outside this class can do either. This field is
    ''' typed as the abstract MovementScreenBase, so it can refer to any derived screen.
    ''' </summary>
    Public WithEvents Tela_Movimento As S9_Telas.MovementScreenBase
    Public WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    Public WithEvents Tela_Raiz_2 As System.Windows.Controls.Grid
    Public WithEvents Tela_Raiz As System.Windows.Controls.Grid
    Public WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    Public WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    Public WithEvents Cab_Nome As System.Windows.Controls.TextBlock
    Public WithEvents Borda_Seq_Geral As System.Windows.Controls.Border
    Public WithEvents StackPanel_Sequencia As System.Windows.Controls.StackPanel
    Public WithEvents TextBlock_Seq_Geral As System.Windows.Controls.TextBlock
    Public WithEvents TextBlockExibicao_Sequencia As JaltaRioControls.JaltaRioTextBlockExibicao
    Public WithEvents TextBox_Sequencia As JaltaRioControls.JaltaRioTextBox
    Public WithEvents Aba_Contingencia As System.Windows.Controls.Grid
    Public WithEvents Aba_Indicador_Destino As System.Windows.Controls.Grid
    Public WithEvents Indicador_Destino_Nome As System.Windows.Controls.TextBlock
    Public WithEvents Aba_NF_CF As System.Windows.Controls.Grid
    Public WithEvents Grid_Aba_CF As System.Windows.Controls.Grid
    Public WithEvents Texto_Aba_CF As System.Windows.Controls.TextBlock
    Public WithEvents Grid_Aba_NF As System.Windows.Controls.Grid
    Public WithEvents Texto_Aba_NF As System.Windows.Controls.TextBlock
    Public WithEvents Grid_Abas_Estoque As System.Windows.Controls.Grid
    Public WithEvents Conteudo_Estoque_Nao_Efetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Estoque_Efetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Somente_Servico_Efetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Estoque_Desefetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Somente_Servico_Desefetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Financ_Nao_Efetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Financ_Efetivado As System.Windows.Controls.ContentControl
    Public WithEvents Conteudo_Financ_Desefetivado As System.Windows.Controls.ContentControl
    Public WithEvents Aba_Sinal As System.Windows.Controls.Grid
    Public WithEvents Aba_Operador As System.Windows.Controls.Grid
    Public WithEvents Operador_Nome As System.Windows.Controls.TextBlock
    Public WithEvents Aba_Liberado_Por As System.Windows.Controls.Grid
    Public WithEvents BordaExterna_Movimento As System.Windows.Controls.Border
    Public WithEvents Conteudo_Borda_Externa As System.Windows.Controls.Grid
    Public WithEvents Grid_Conteudo_Normal_Tela As System.Windows.Controls.Grid
    Public WithEvents Grid_Menu_Superior As System.Windows.Controls.Grid
    Public WithEvents Expander_Saida As JaltaRioControls.JaltaRioExpander
    Public WithEvents Largura_Celula_Modelo As System.Windows.Controls.Grid
    ''' <summary>
    ''' Stackpanel_Cliente_Saida is a Border, despite its name, so only Border members are available
    ''' through it. The same holds for the other Stackpanel_ and StackPanel_ fields below that are
    ''' typed as Border. StackPanel_ProdServ, StackPanel_Recebimento_Pagamento,
    ''' StackPanel_Devolucao, StackPanel_Entrega and StackPanel_Frete really are StackPanels.
    ''' </summary>
    Public WithEvents Stackpanel_Cliente_Saida As System.Windows.Controls.Border
    Public WithEvents Grid_Cliente As System.Windows.Controls.Grid
    ''' <summary>
    ''' Border_Cliente_Saida is a StackPanel, the reverse of the field just above it.
    ''' </summary>
    Public WithEvents Border_Cliente_Saida As System.Windows.Controls.StackPanel
    Public WithEvents Button_Troca_Cli_For As JaltaRioControls.JaltaRioButton
    Public WithEvents Button_Editar_Detalhe_Cli_For As JaltaRioControls.JaltaRioButton
    Public WithEvents Button_Adicionar_Cli_For As JaltaRioControls.JaltaRioButton
    Public WithEvents Button_Informacoes_Cli_For As JaltaRioControls.JaltaRioButton
    Public WithEvents Icone_Atencao_Cli_For_Saidas As JaltaRioControls.JaltaRioIcone_Atencao
    Public WithEvents Stackpanel_Operacao_Saida As System.Windows.Controls.Border
    Public WithEvents Grid_Operacao As System.Windows.Controls.Grid
    Public WithEvents Button_Troca_Operacao As JaltaRioControls.JaltaRioButton
    Public WithEvents Icone_Atencao_Operacao_Saidas As JaltaRioControls.JaltaRioIcone_Atencao
    Public WithEvents Stackpanel_Modelo_Nota_saida As System.Windows.Controls.Border
    Public WithEvents Grid_Modelo_da_Nota_Saida As System.Windows.Controls.Grid
    Public WithEvents B_Trocar_Modelo_Nota_Saida As JaltaRioControls.JaltaRioButton
    Public WithEvents Stackpanel_Presencial_Saida As System.Windows.Controls.Border
    Public WithEvents Button_Troca_Presencial_Saida As JaltaRioControls.JaltaRioButton
    Public WithEvents Textblock_Presencial_Saida As System.Windows.Controls.TextBlock
    Public WithEvents StackPanel_Tabela_Precos_Saida As System.Windows.Controls.Border
    Public WithEvents Grid_Tabela_Precos As System.Windows.Controls.Grid
    Public WithEvents Button_Troca_Tabela As JaltaRioControls.JaltaRioButton
    Public WithEvents Tabela_Geral As System.Windows.Controls.TextBlock
    Public WithEvents Saidas_Op_Detalhe1 As System.Windows.Controls.Grid
    Public WithEvents Saidas_Op_Detalhe2 As System.Windows.Controls.Grid
    Public WithEvents Saidas_Op_Detalhe3 As System.Windows.Controls.Grid
    ''' <summary>
    ''' TextBox_Prazo_Maximo_Reserva is a JaltaRioTextBoxNumerico, the same control type used for the
    ''' note number fields, not a plain JaltaRioTextBox.
    ''' </summary>
    Public WithEvents TextBox_Prazo_Maximo_Reserva As JaltaRioControls.JaltaRioTextBoxNumerico
    Public WithEvents Saidas_Cli_Detalhe1 As System.Windows.Controls.Grid
    Public WithEvents Saidas_Cli_Detalhe2 As System.Windows.Controls.Grid
    Public WithEvents Saidas_Cli_Detalhe3 As System.Windows.Controls.Grid
    Public WithEvents Saidas_Cli_Detalhe4 As System.Windows.Controls.Grid
    Public WithEvents Grid_Comissao_Fixa As System.Windows.Controls.Grid
    ''' <summary>
    ''' Check_Comiss_Fixa_Saidas_Faixa_Grande and Check_Comiss_Fixa_Entradas_Faixa_Grande are
    ''' separate checkbox fields. Setting one does not change the other.
    ''' </summary>
    Public WithEvents Check_Comiss_Fixa_Saidas_Faixa_Grande As JaltaRioControls.JaltaRioCheckBox
    Public WithEvents Grid_Referencia_Interna As System.Windows.Controls.Grid
    Public WithEvents Referencia_Interna As JaltaRioControls.JaltaRioTextBox
    Public WithEvents Texto_Observacoes As JaltaRioControls.JaltaRioTextBox
    Public WithEvents B_Observacao_Adicional As JaltaRioControls.JaltaRioButton
    Public WithEvents StackPanel_Vendedor_1 As System.Windows.Controls.Border
    Public WithEvents Grid_Vendedor_1 As System.Windows.Controls.Grid
    Public WithEvents B_Trocar_Vendedor1 As JaltaRioControls.JaltaRioButton
    Public WithEvents StackPanel_Vendedor_2 As System.Windows.Controls.Border
    ''' <summary>
    ''' Borda_Vendedor_2 is a StackPanel, not a Border.
    ''' </summary>
    Public WithEvents Borda_Vendedor_2 As System.Windows.Controls.StackPanel
    Public WithEvents B_Trocar_Vendedor2 As JaltaRioControls.JaltaRioButton
    Public WithEvents B_Remover_Vendedor2 As JaltaRioControls.JaltaRioButton
    Public WithEvents Nome_Vendedor2 As System.Windows.Controls.TextBlock
    Public WithEvents StackPanel_Comissionado_Saidas_Faixa_Grande As System.Windows.Controls.Border
    Public WithEvents B_Trocar_Comissionado As JaltaRioControls.JaltaRioButton
    Public WithEvents Comissionado As System.Windows.Controls.TextBlock
    Public WithEvents Grid_Externo_Nota_Ao_Consumidor As System.Windows.Controls.Grid
    Public WithEvents Grid_Nota_Ao_Consumidor As System.Windows.Controls.Grid
    Public WithEvents Data_Nota_Consumidor As JaltaRioControls.JaltaRioDatePicker
    ''' <summary>
    ''' Serie_Consumidor and SubSerie_Consumidor are JaltaRioTextBox, while Nota_Consumidor is
    ''' JaltaRioTextBoxNumerico. Serie_NFe_Entrada and Numero_NFe_Entrada follow the same split, so
    ''' the series fields do not use the numeric control type.
    ''' </summary>
    Public WithEvents Serie_Consumidor As JaltaRioControls.JaltaRioTextBox
    Public WithEvents SubSerie_Consumidor As JaltaRioControls.JaltaRioTextBox
    Public WithEvents Nota_Consumidor As JaltaRioControls.JaltaRioTextBoxNumerico
    ''' <summary>
    ''' B_Gravar_Nota_Consumidor and B_Gravar_Nota are JaltaRioButton, not the
    ''' System.Windows.Controls.Button used by B_Gravar in the footer.
    ''' </summary>
    Public WithEvents B_Gravar_Nota_Consumidor As JaltaRioControls.JaltaRioButton
    Public WithEvents Expander_Entrada As JaltaRioControls.JaltaRioExpander
    Public WithEvents Largura_Grid_Entrada As System.Windows.Controls.Grid
    Public WithEvents Stackpanel_Fornecedor_Entrada As System.Windows.Controls.Border
    Public WithEvents Grid_Fornecedor_Entrada As System.Windows.Controls.Grid
    Public WithEvents Stack_Buttons_Fornec As System.Windows.Controls.StackPanel
    Public WithEvents Button_Troca_Cli_For_Entradas_Faixa_Pequena As JaltaRioControls.JaltaRioButton
    Public WithEvents Button_Editar_Detalhe_Cli_For_Entradas_Faixa_Pequena As JaltaRioControls.JaltaRioButton
    Public WithEvents Button_Adicionar_Cli_For_Entradas_Faixa_Pequena As JaltaRioControls.JaltaRioButton
    Public WithEvents Icone_Atencao_Cli_For_Entradas As JaltaRioControls.JaltaRioIcone_Atencao
    Public WithEvents Stackpanel_Operacao_Entrada As System.Windows.Controls.Border
    Public WithEvents Grid_Operacao_Entrada As System.Windows.Controls.Grid
    Public WithEvents Button_Troca_Operacao_Entradas_Faixa_Pequena As JaltaRioControls.JaltaRioButton
    Public WithEvents StackPanel_Tabela_Precos_Entrada As System.Windows.Controls.Border
    Public WithEvents Grid_Tabela_Precos_Entrada As System.Windows.Controls.Grid
    Public WithEvents Button_Troca_Tabela_Entradas_Faixa_Pequena As JaltaRioControls.JaltaRioButton
    Public WithEvents Tabela_Geral_Entradas_Faixa_Pequena As System.Windows.Controls.TextBlock
    Public WithEvents Entradas_Cli_Detalhe1 As System.Windows.Controls.Grid
    Public WithEvents Texto_Observacoes_Entrada As JaltaRioControls.JaltaRioTextBox
    Public WithEvents B_Observacao_Adicional_Entrada As JaltaRioControls.JaltaRioButton
    Public WithEvents Check_Comiss_Fixa_Entradas_Faixa_Grande As JaltaRioControls.JaltaRioCheckBox
    Public WithEvents Grid_Dados_Nota_Terceiro As System.Windows.Controls.Grid
    ''' <summary>
    ''' Combo_Modelo is a JaltaRioComboBox, like the footer menu combos, so the same control type
    ''' serves as both a data-entry field and an action menu here.
    ''' </summary>
    Public WithEvents Combo_Modelo As JaltaRioControls.JaltaRioComboBox
    Public WithEvents Numero_NFe_Entrada As JaltaRioControls.JaltaRioTextBoxNumerico
    Public WithEvents Serie_NFe_Entrada As JaltaRioControls.JaltaRioTextBox
    Public WithEvents DatePicker_NFe_Entrada_Emissao As JaltaRioControls.JaltaRioDatePicker
    Public WithEvents NFe_Entrada_Chave As JaltaRioControls.JaltaRioTextBox
    Public WithEvents B_Gravar_Nota As JaltaRioControls.JaltaRioButton
    Public WithEvents Grid_Limite_Credito As System.Windows.Controls.Grid
    Public WithEvents Grid_Valor_Limite_Credito As System.Windows.Controls.Grid
    Public WithEvents Grid_Limite_Credito_Vencido As System.Windows.Controls.Grid
    Public WithEvents Grid_TEF As System.Windows.Controls.Grid
    Public WithEvents Grid_Host As System.Windows.Controls.Grid
    Public WithEvents StackPanel_ProdServ As System.Windows.Controls.StackPanel
    Public WithEvents Grid_Host_ProdServ As System.Windows.Controls.Grid
    Public WithEvents Border_ProdServ As System.Windows.Controls.Border
    Public WithEvents TextBlock_ProdServ As System.Windows.Controls.TextBlock
    Public WithEvents StackPanel_Recebimento_Pagamento As System.Windows.Controls.StackPanel
    Public WithEvents Grid_Host_Recebimento_Pagamento As System.Windows.Controls.Grid
    Public WithEvents Border_Recebimento_Pagamento As System.Windows.Controls.Border
    Public WithEvents TextBlock_Recebimento As System.Windows.Controls.TextBlock
    Public WithEvents StackPanel_Devolucao As System.Windows.Controls.StackPanel
    Public WithEvents Grid_Host_Devolucao As System.Windows.Controls.Grid
    Public WithEvents Border_Devolucao As System.Windows.Controls.Border
    Public WithEvents TextBlock_Devolucao As System.Windows.Controls.TextBlock
    Public WithEvents StackPanel_Entrega As System.Windows.Controls.StackPanel
    Public WithEvents Grid_Host_Entrega As System.Windows.Controls.Grid
    Public WithEvents Border_Entrega As System.Windows.Controls.Border
    Public WithEvents TextBlock_Entrega As System.Windows.Controls.TextBlock
    Public WithEvents StackPanel_Frete As System.Windows.Controls.StackPanel
    Public WithEvents Grid_Host_Frete As System.Windows.Controls.Grid
    Public WithEvents Border_Frete As System.Windows.Controls.Border
    Public WithEvents TextBlock_Frete As System.Windows.Controls.TextBlock
    Public WithEvents Grid_Espaco_Esquerda As System.Windows.Controls.Grid
    ''' <summary>
    ''' Grid_Tipos_Documentos_Fiscais is a Border, not a Grid. It can hold only a single Child and
    ''' has no row or column definitions.
    ''' </summary>
    Public WithEvents Grid_Tipos_Documentos_Fiscais As System.Windows.Controls.Border
    ''' <summary>
    ''' Listbox_Documentos_Fiscais is a JaltaRioListBox. The fully qualified name keeps it distinct
    ''' from System.Windows.Forms.ListBox.
    ''' </summary>
    Public WithEvents Listbox_Documentos_Fiscais As JaltaRioControls.JaltaRioListBox
    Public WithEvents Grid_Menu_Rodape As System.Windows.Controls.Grid
    ''' <summary>
    ''' B_Gravar, B_Receber, B_Estoque, B_Limpar, B_Buscar, B_Config_Tela, B_Documentos and
    ''' B_Trocar_Usuario are Buttons and raise Click. The menu entries typed as Border or TextBlock
    ''' have no Click event, so their handlers have to use mouse events instead.
    ''' </summary>
    Public WithEvents Menu_Salva As System.Windows.Controls.Border
    Public WithEvents Balao_Gravar As JaltaRioControls.JaltaRioBalaoAviso
    ''' <summary>
    ''' Fully qualified type names are needed throughout these declarations. Both
    ''' System.Windows.Controls and System.Windows.Forms are imported, and short names such as
    ''' Button, ComboBox, TextBox and ListBox exist in both namespaces, so an unqualified name would
    ''' be ambiguous.
    ''' </summary>
    Public WithEvents B_Gravar As System.Windows.Controls.Button
    Public WithEvents Balao_Receber As JaltaRioControls.JaltaRioBalaoAviso
    Public WithEvents B_Receber As System.Windows.Controls.Button
    Public WithEvents Balao_Estoque As JaltaRioControls.JaltaRioBalaoAviso
    Public WithEvents B_Estoque As System.Windows.Controls.Button
    Public WithEvents B_Limpar As System.Windows.Controls.Button
    Public WithEvents B_Buscar As System.Windows.Controls.Button
    Public WithEvents B_Config_Tela As System.Windows.Controls.Button
    Public WithEvents Combo_Impressao As JaltaRioControls.JaltaRioComboBox
    ''' <summary>
    ''' Imprimir_Boleto_Laser and the print options that follow are separate fields from their Item_
    ''' ComboBoxItem counterparts. Changing the visibility of one field does not change the other.
    ''' </summary>
    Public WithEvents Imprimir_Boleto_Laser As System.Windows.Controls.Border
    Public WithEvents B_Ticket As System.Windows.Controls.Border
    Public WithEvents Item_Carne_Codigo_Barras As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Carne_Com_Codigo_Barras As System.Windows.Controls.Border
    Public WithEvents B_Carne_Customizado As System.Windows.Controls.Border
    ''' <summary>
    ''' B_Ticket_Saida is a TextBlock, unlike the Border-typed B_ entries around it.
    ''' </summary>
    Public WithEvents B_Ticket_Saida As System.Windows.Controls.TextBlock
    Public WithEvents Item_Imprimir_Faturas As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Imprimir_Faturas As System.Windows.Controls.Border
    Public WithEvents B_Folha_Despacho As System.Windows.Controls.Border
    Public WithEvents B_Relatorio_Entrada As System.Windows.Controls.Border
    Public WithEvents Combo_Email As JaltaRioControls.JaltaRioComboBox
    Public WithEvents B_Boleto_Email As System.Windows.Controls.Border
    Public WithEvents B_Email As System.Windows.Controls.Border
    Public WithEvents B_Ticket_PDF_Email As System.Windows.Controls.Border
    Public WithEvents Combo_Desconto As JaltaRioControls.JaltaRioComboBox
    Public WithEvents Item_B_Alterar_Preco_Unitario As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Alterar_Preco_Unitario As System.Windows.Controls.Border
    Public WithEvents Item_B_Desconto As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Desconto As System.Windows.Controls.Border
    Public WithEvents Item_B_Totais As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Totais As System.Windows.Controls.Border
    Public WithEvents Item_B_Total_Outras_Tabelas As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Total_Outras_Tabelas As System.Windows.Controls.Border
    Public WithEvents Item_B_Total_Outras_Moedas As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Total_Outras_Moedas As System.Windows.Controls.Border
    Public WithEvents Item_B_Despesas_Acessorias As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_Despesas_Acessorias As System.Windows.Controls.Border
    ''' <summary>
    ''' B_Cadrastro_Cliente and B_Foto_do_Cliente are TextBlocks, not Borders. B_Cancelar_C_F and
    ''' B_Abrir_Gaveta further down are TextBlocks too.
    ''' </summary>
    Public WithEvents B_Cadrastro_Cliente As System.Windows.Controls.TextBlock
    Public WithEvents B_Foto_do_Cliente As System.Windows.Controls.TextBlock
    Public WithEvents Combo_Outras_Opcoes As JaltaRioControls.JaltaRioComboBox
    Public WithEvents Sincronizar_Base_Online As System.Windows.Controls.Border
    Public WithEvents Item_Mostrar_OS_Importada As System.Windows.Controls.ComboBoxItem
    Public WithEvents Mostrar_OS_Importada As System.Windows.Controls.Border
    Public WithEvents Item_Lancar_Componente_Industria As System.Windows.Controls.ComboBoxItem
    Public WithEvents Lancar_Componente_Industria As System.Windows.Controls.Border
    Public WithEvents Item_Importar_XML As System.Windows.Controls.ComboBoxItem
    Public WithEvents Importar_XML As System.Windows.Controls.Border
    Public WithEvents Item_Confirmar_Verificar_Impostos_XML As System.Windows.Controls.ComboBoxItem
    Public WithEvents Confirmar_Verificar_Impostos_XML As System.Windows.Controls.Border
    Public WithEvents Item_Informacoes_Importacao As System.Windows.Controls.ComboBoxItem
    Public WithEvents Informacoes_Importacao As System.Windows.Controls.Border
    Public WithEvents Item_Obs_Fiscais As System.Windows.Controls.ComboBoxItem
    Public WithEvents Obs_Fiscais As System.Windows.Controls.Border
    Public WithEvents Item_Data_Acerto_Emprestimo As System.Windows.Controls.ComboBoxItem
    Public WithEvents Data_Acerto_Emprestimo As System.Windows.Controls.Border
    Public WithEvents Item_Informacao_NFSe As System.Windows.Controls.ComboBoxItem
    Public WithEvents Informacao_NFSe As System.Windows.Controls.Border
    Public WithEvents Item_Digita_Grade As System.Windows.Controls.ComboBoxItem
    ''' <summary>
    ''' Digita_Grade is a ContentControl, while the option fields around it are Borders. A
    ''' DirectCast of this field to Border fails at run time, so loops or helpers that treat these
    ''' options as Border must handle it separately.
    ''' </summary>
    Public WithEvents Digita_Grade As System.Windows.Controls.ContentControl
    Public WithEvents Item_Importar_Operacao_Contraria As System.Windows.Controls.ComboBoxItem
    Public WithEvents Importar_Operacao_Contraria As System.Windows.Controls.Border
    Public WithEvents Item_Informacoes_Exportacao As System.Windows.Controls.ComboBoxItem
    Public WithEvents Informacoes_Exportacao As System.Windows.Controls.Border
    Public WithEvents Item_Pedido_Venda_Entrega As System.Windows.Controls.ComboBoxItem
    Public WithEvents Pedido_Venda_Entrega As System.Windows.Controls.Border
    Public WithEvents Item_Pedido_Compra_Junta_Pedido As System.Windows.Controls.ComboBoxItem
    Public WithEvents Pedido_Compra_Junta_Pedido As System.Windows.Controls.Border
    Public WithEvents Item_Pedido_Compra_Recebimento_Parcial As System.Windows.Controls.ComboBoxItem
    Public WithEvents Pedido_Compra_Recebimento_Parcial As System.Windows.Controls.Border
    Public WithEvents Item_Transforma_Pedido_Compra As System.Windows.Controls.ComboBoxItem
    Public WithEvents Transforma_Pedido_Compra As System.Windows.Controls.Border
    Public WithEvents Item_Gerar_Etiquetas As System.Windows.Controls.ComboBoxItem
    Public WithEvents Gerar_Etiquetas As System.Windows.Controls.Border
    Public WithEvents Item_Abrir_Reserva As System.Windows.Controls.ComboBoxItem
    Public WithEvents Abrir_Reserva As System.Windows.Controls.Border
    Public WithEvents Item_Apagar_Movimento As System.Windows.Controls.ComboBoxItem
    Public WithEvents Apagar_Movimento As System.Windows.Controls.Border
    Public WithEvents Item_Desefetivar_Movimento As System.Windows.Controls.ComboBoxItem
    Public WithEvents Desefetivar_Movimento As System.Windows.Controls.Border
    Public WithEvents Item_Calculo_Custo_Venda As System.Windows.Controls.ComboBoxItem
    Public WithEvents Calculo_Custo_Venda As System.Windows.Controls.Border
    Public WithEvents Item_Carne_Cod_Barras As System.Windows.Controls.ComboBoxItem
    Public WithEvents Carne_Cod_Barras As System.Windows.Controls.Border
    ''' <summary>
    ''' Item_Copiar_Saida is a JaltaRioComboBoxItem. The other Item_ entries in these combos are
    ''' plain ComboBoxItem or JaltaRioMenuItem, so code that matches entries by exact type will not
    ''' treat it like its neighbours.
    ''' </summary>
    Public WithEvents Item_Copiar_Saida As JaltaRioControls.JaltaRioComboBoxItem
    Public WithEvents B_Copia_Saida As System.Windows.Controls.Border
    Public WithEvents Item_Orcamento As System.Windows.Controls.ComboBoxItem
    Public WithEvents Border_Mais_Info_orcamento As System.Windows.Controls.Border
    ''' <summary>
    ''' Item_Transforma_Orcamento_Saida and the other Item_ fields typed JaltaRioMenuItem below are
    ''' not ComboBoxItem. Code that selects or hides entries as ComboBoxItem does not reach them.
    ''' </summary>
    Public WithEvents Item_Transforma_Orcamento_Saida As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Transforma_Orcamento_Saida As System.Windows.Controls.TextBlock
    Public WithEvents Item_Mantem_Orcamento_Cria_Venda As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Mantem_Orcamento_Cria_Venda As System.Windows.Controls.TextBlock
    Public WithEvents Item_Transferencia_Entrada As System.Windows.Controls.ComboBoxItem
    Public WithEvents Border_Mais_Info_transf_Entrada As System.Windows.Controls.Border
    Public WithEvents Importar_Arquivo_Transferencia As System.Windows.Controls.TextBlock
    Public WithEvents Item_Importar_Itens_Transferencia_Entrada As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Importar_Itens_Transferencia_Entrada As System.Windows.Controls.TextBlock
    Public WithEvents Item_Transferencia As System.Windows.Controls.ComboBoxItem
    Public WithEvents Border_Mais_Info_transf As System.Windows.Controls.Border
    Public WithEvents Item_Gerar_Arquivo_Transferencia As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Gerar_Arquivo_Transferencia As System.Windows.Controls.TextBlock
    Public WithEvents Item_Importar_Itens_Transferencia As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Importar_Itens_Transferencia As System.Windows.Controls.TextBlock
    Public WithEvents Item_Caixa As System.Windows.Controls.ComboBoxItem
    Public WithEvents Menu As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Border_Mais_Info As System.Windows.Controls.Border
    Public WithEvents Item_Sangria As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Sangria As System.Windows.Controls.TextBlock
    Public WithEvents Item_Fechar_Dia As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Fechar_Dia As System.Windows.Controls.TextBlock
    Public WithEvents Grupo_Prod_Serv As System.Windows.Controls.ComboBoxItem
    Public WithEvents Border_Mais_Info_Prod_Serv As System.Windows.Controls.Border
    Public WithEvents Item_Lancar_Serie As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Lancar_Serie As System.Windows.Controls.TextBlock
    Public WithEvents Item_Lancar_Lote As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Lancar_Lote As System.Windows.Controls.TextBlock
    Public WithEvents Item_Importar_Itens As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents B_Importar_Itens As System.Windows.Controls.TextBlock
    Public WithEvents Item_Importar_Itens_OS As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Importar_Itens_OS As System.Windows.Controls.TextBlock
    Public WithEvents Item_Importar_Itens_Arquivo_Texto As JaltaRioControls.JaltaRioMenuItem
    Public WithEvents Importar_Itens_Arquivo_Texto As System.Windows.Controls.TextBlock
    Public WithEvents Item_Atalhos_Troca As System.Windows.Controls.ComboBoxItem
    Public WithEvents Atalhos_Troca As System.Windows.Controls.Border
    ''' <summary>
    ''' Combo_NFe, Combo_NFCe and Combo_SAT each hold their own set of Border-typed actions. An
    ''' entry in one combo is a different field from the similarly named entry in another, for
    ''' example B_NFe_Danfe, B_NFCe_Danfe and B_SAT_Danfe.
    ''' </summary>
    Public WithEvents Combo_NFe As JaltaRioControls.JaltaRioComboBox
    Public WithEvents B_NFe As System.Windows.Controls.Border
    Public WithEvents B_NFe_Consultar As System.Windows.Controls.Border
    Public WithEvents B_NFe_Cancelar As System.Windows.Controls.Border
    Public WithEvents B_NFe_Danfe As System.Windows.Controls.Border
    Public WithEvents B_NFe_Email As System.Windows.Controls.Border
    Public WithEvents B_NFe_Carta_Correcao As System.Windows.Controls.Border
    Public WithEvents B_NFe_Exportar_XML_Suporte As System.Windows.Controls.Border
    Public WithEvents B_NFe_Exportar_XML_Distribuicao As System.Windows.Controls.Border
    Public WithEvents B_NFe_Exportar_XML_Distribuicao_Cancelamento As System.Windows.Controls.Border
    Public WithEvents B_NFe_Exportar_XML_Distribuicao_Carta_Correcao As System.Windows.Controls.Border
    Public WithEvents Item_NFe_Complementar As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_NFe_Complementar As System.Windows.Controls.Border
    Public WithEvents Item_NFe_Ajuste As System.Windows.Controls.ComboBoxItem
    Public WithEvents Informacoes_Nota_Fiscal_Ajuste As System.Windows.Controls.Border
    Public WithEvents Combo_NFCe As JaltaRioControls.JaltaRioComboBox
    Public WithEvents B_NFCe As System.Windows.Controls.Border
    Public WithEvents B_NFCe_Consultar As System.Windows.Controls.Border
    Public WithEvents B_NFCe_Cancelar As System.Windows.Controls.Border
    Public WithEvents B_NFCe_Exportar_XML_Suporte As System.Windows.Controls.Border
    Public WithEvents B_NFCe_Exportar_XML_Distribuicao As System.Windows.Controls.Border
    Public WithEvents B_NFCe_Exportar_XML_Distribuicao_Cancelamento As System.Windows.Controls.Border
    Public WithEvents Item_Informacao_NFCE As System.Windows.Controls.ComboBoxItem
    Public WithEvents Informacao_NFCE As System.Windows.Controls.Border
    Public WithEvents Item_Danfe_NFCE As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_NFCe_Danfe As System.Windows.Controls.Border
    Public WithEvents B_NFCe_Email As System.Windows.Controls.Border
    Public WithEvents Item_Danfe_NFCE_Enviar_Email As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_NFCe_Danfe_Enviar_Email As System.Windows.Controls.Border
    Public WithEvents Combo_SAT As JaltaRioControls.JaltaRioComboBox
    Public WithEvents B_SAT As System.Windows.Controls.Border
    Public WithEvents B_SAT_Consultar As System.Windows.Controls.Border
    Public WithEvents B_SAT_Cancelar As System.Windows.Controls.Border
    Public WithEvents B_SAT_Exportar_XML_Suporte As System.Windows.Controls.Border
    Public WithEvents B_SAT_Exportar_XML_Distribuicao As System.Windows.Controls.Border
    Public WithEvents B_SAT_Exportar_XML_Distribuicao_Cancelamento As System.Windows.Controls.Border
    Public WithEvents Item_Informacao_SAT As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_SAT_Dados_Cliente As System.Windows.Controls.Border
    Public WithEvents Item_Danfe_SAT As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_SAT_Danfe As System.Windows.Controls.Border
    Public WithEvents Item_Email_SAT As System.Windows.Controls.ComboBoxItem
    Public WithEvents B_SAT_Email As System.Windows.Controls.Border
    ''' <summary>
    ''' Combo_Copiar_Saida and Combo_Cupom_Fiscal are JaltaRioComboBox fields, separate from
    ''' Item_Copiar_Saida and B_Copia_Saida declared earlier.
    ''' </summary>
    Public WithEvents Combo_Copiar_Saida As JaltaRioControls.JaltaRioComboBox
    Public WithEvents Combo_Cupom_Fiscal As JaltaRioControls.JaltaRioComboBox
    Public WithEvents B_Cancelar_C_F As System.Windows.Controls.TextBlock
    Public WithEvents B_Abrir_Gaveta As System.Windows.Controls.TextBlock
    Public WithEvents B_Documentos As System.Windows.Controls.Button
    Public WithEvents B_Trocar_Usuario As System.Windows.Controls.Button
    ''' <summary>
    ''' Balao_Informar_tipo_recebimento is a plain Grid. Balao_Gravar, Balao_Receber and
    ''' Balao_Estoque are JaltaRioBalaoAviso, so JaltaRioBalaoAviso members cannot be used through
    ''' this field.
    ''' </summary>
    Public WithEvents Balao_Informar_tipo_recebimento As System.Windows.Controls.Grid
    Public WithEvents Text_Mensagem_Financeiro As System.Windows.Controls.TextBlock
    Public WithEvents Grid_Host_Menu_Fiscal As System.Windows.Controls.Grid

End Class
