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
    ''' <summary>
    ''' Stackpanel_Cliente_Saida is a Border, despite its name, so only Border members are available
    ''' through it. The same holds for the other Stackpanel_ and StackPanel_ fields below that are
    ''' typed as Border. StackPanel_ProdServ, StackPanel_Recebimento_Pagamento,
    ''' StackPanel_Devolucao, StackPanel_Entrega and StackPanel_Frete really are StackPanels.
    ''' </summary>
    ''' <summary>
    ''' Border_Cliente_Saida is a StackPanel, the reverse of the field just above it.
    ''' </summary>
    ''' <summary>
    ''' TextBox_Prazo_Maximo_Reserva is a JaltaRioTextBoxNumerico, the same control type used for the
    ''' note number fields, not a plain JaltaRioTextBox.
    ''' </summary>
    ''' <summary>
    ''' Check_Comiss_Fixa_Saidas_Faixa_Grande and Check_Comiss_Fixa_Entradas_Faixa_Grande are
    ''' separate checkbox fields. Setting one does not change the other.
    ''' </summary>
    ''' <summary>
    ''' Borda_Vendedor_2 is a StackPanel, not a Border.
    ''' </summary>
    ''' <summary>
    ''' Serie_Consumidor and SubSerie_Consumidor are JaltaRioTextBox, while Nota_Consumidor is
    ''' JaltaRioTextBoxNumerico. Serie_NFe_Entrada and Numero_NFe_Entrada follow the same split, so
    ''' the series fields do not use the numeric control type.
    ''' </summary>
    ''' <summary>
    ''' B_Gravar_Nota_Consumidor and B_Gravar_Nota are JaltaRioButton, not the
    ''' System.Windows.Controls.Button used by B_Gravar in the footer.
    ''' </summary>
    ''' <summary>
    ''' Combo_Modelo is a JaltaRioComboBox, like the footer menu combos, so the same control type
    ''' serves as both a data-entry field and an action menu here.
    ''' </summary>
    ''' <summary>
    ''' Grid_Tipos_Documentos_Fiscais is a Border, not a Grid. It can hold only a single Child and
    ''' has no row or column definitions.
    ''' </summary>
    ''' <summary>
    ''' Listbox_Documentos_Fiscais is a JaltaRioListBox. The fully qualified name keeps it distinct
    ''' from System.Windows.Forms.ListBox.
    ''' </summary>
    ''' <summary>
    ''' B_Gravar, B_Receber, B_Estoque, B_Limpar, B_Buscar, B_Config_Tela, B_Documentos and
    ''' B_Trocar_Usuario are Buttons and raise Click. The menu entries typed as Border or TextBlock
    ''' have no Click event, so their handlers have to use mouse events instead.
    ''' </summary>
    ''' <summary>
    ''' Fully qualified type names are needed throughout these declarations. Both
    ''' System.Windows.Controls and System.Windows.Forms are imported, and short names such as
    ''' Button, ComboBox, TextBox and ListBox exist in both namespaces, so an unqualified name would
    ''' be ambiguous.
    ''' </summary>
    ''' <summary>
    ''' Imprimir_Boleto_Laser and the print options that follow are separate fields from their Item_
    ''' ComboBoxItem counterparts. Changing the visibility of one field does not change the other.
    ''' </summary>
    ''' <summary>
    ''' B_Ticket_Saida is a TextBlock, unlike the Border-typed B_ entries around it.
    ''' </summary>
    ''' <summary>
    ''' B_Cadrastro_Cliente and B_Foto_do_Cliente are TextBlocks, not Borders. B_Cancelar_C_F and
    ''' B_Abrir_Gaveta further down are TextBlocks too.
    ''' </summary>
    ''' <summary>
    ''' Digita_Grade is a ContentControl, while the option fields around it are Borders. A
    ''' DirectCast of this field to Border fails at run time, so loops or helpers that treat these
    ''' options as Border must handle it separately.
    ''' </summary>
    ''' <summary>
    ''' Item_Copiar_Saida is a JaltaRioComboBoxItem. The other Item_ entries in these combos are
    ''' plain ComboBoxItem or JaltaRioMenuItem, so code that matches entries by exact type will not
    ''' treat it like its neighbours.
    ''' </summary>
    ''' <summary>
    ''' Item_Transforma_Orcamento_Saida and the other Item_ fields typed JaltaRioMenuItem below are
    ''' not ComboBoxItem. Code that selects or hides entries as ComboBoxItem does not reach them.
    ''' </summary>
    ''' <summary>
    ''' Combo_NFe, Combo_NFCe and Combo_SAT each hold their own set of Border-typed actions. An
    ''' entry in one combo is a different field from the similarly named entry in another, for
    ''' example B_NFe_Danfe, B_NFCe_Danfe and B_SAT_Danfe.
    ''' </summary>
    ''' <summary>
    ''' Combo_Copiar_Saida and Combo_Cupom_Fiscal are JaltaRioComboBox fields, separate from
    ''' Item_Copiar_Saida and B_Copia_Saida declared earlier.
    ''' </summary>
    ''' <summary>
    ''' Balao_Informar_tipo_recebimento is a plain Grid. Balao_Gravar, Balao_Receber and
    ''' Balao_Estoque are JaltaRioBalaoAviso, so JaltaRioBalaoAviso members cannot be used through
    ''' this field.
    ''' </summary>

End Class
