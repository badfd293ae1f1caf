' Connects each named element of the accounts search screen's markup to a field of this partial
' class, and supplies small helpers that work on those fields. The XAML loader calls Connect once
' for each named element, passing the id it gave that element in markup order along with the live
' instance. The matching branch casts the instance and stores it, so a field stays Nothing until
' loading has reached its element. Only one element, the options menu, also gets an event handler
' here. The other members read check box state and tab order, move focus, raise the search
' completed and cancelled events, switch photo lookup by template name, and pass the no-records
' dialog as a callback when the wait indicator is hidden.
#Region "Imports"

Imports System.ComponentModel
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports System.Data.Linq.SqlClient
Imports S9_Sync_Classes
Imports System.Windows.Interop
Imports S9_Email
Imports Xceed.Wpf.DataGrid
Imports DocumentFormat.OpenXml.Bibliography
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports System.Windows.Documents.DocumentStructures
Imports Xceed.Wpf.DataGrid.Converters
Imports S9_Sync

#End Region

Partial Public Class AccountsSearchScreen
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Maps a connection id to a field. Each id comes from the element's position in the markup, so
    ''' adding, removing or reordering named elements there shifts the ids, and every branch must be
    ''' brought back in line. CType throws InvalidCastException when an element's type in the markup
    ''' no longer matches its cast. For example, if the box at id 64 became a plain text box while
    ''' the cast still named the numeric box, loading would fail there. Every matched branch returns
    ''' at once, so each call sets at most one field.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Id 1 is the root element. The cast names this class's own type, so the field refers to
        ' the screen instance itself.
        If (connectionId = 1) Then
            Me.Tela_Financeiro_Contas_Busca_v2 = CType(target,S9_Telas.AccountsSearchScreen)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Raiz_Contas_Rec_Busca = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Tela_Em_Si_Contas_Rec_Busca = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Titulo = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.Grid_Esquerdo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 6) Then
            Me.Tipo_Parcelas = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 7) Then
            ' Radio buttons at ids 7, 12 and 16 divide the payment form options into three runs:
            ' ids 8 to 11 follow the first, 13 to 15 follow the second, and 17 follows the third.
            Me.Grupo_Parcelamentos = CType(target,JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 8) Then
            Me.Formas_Pagamento_Boleto = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Formas_Pagamento_Carne = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.B_Carne = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 11) Then
            Me.Formas_Pagamento_Carteira = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 12) Then
            Me.Grupo_Cartoes = CType(target,JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.Formas_Pagamento_Cartao_Credito = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.Formas_Pagamento_Cartao_Debito = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.Formas_Pagamento_Convenio = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Grupo_Cheques = CType(target,JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 17) Then
            Me.B_Cheque = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 18) Then
            Me.Grid_Geral_Situacao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 19) Then
            Me.Valor_Situacoes = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 20) Then
            Me.Primeiro_Conteudo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 21) Then
            ' Status check boxes follow three content grids: ids 21 to 26 after the grid at 20, 28
            ' to 30 after the grid at 27, and 32 to 34 after the grid at 31.
            Me.Valor_Situacoes_Em_Aberto = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 22) Then
            Me.Valor_Situacoes_Quitado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 23) Then
            Me.Valor_Situacoes_Cancelado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 24) Then
            ' The renegotiated status has its own stack panel at 24, followed by its check box at
            ' 25 and a help content control at 26.
            Me.Grid_Somente_Renegociado = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 25) Then
            Me.Valor_Situacoes_Renegociado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.B_Ajuda_Somente_Renegociados = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 27) Then
            Me.Segundo_Conteudo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 28) Then
            Me.Valor_Situacoes_Devolvido = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 29) Then
            Me.Valor_Situacoes_Custodiado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.Valor_Situacoes_Depositado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 31) Then
            Me.Terceiro_Conteudo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 32) Then
            Me.Valor_Situacoes_Repassado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 33) Then
            Me.Valor_Situacoes_Descontado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 34) Then
            Me.Valor_Situacoes_Descontado_Baixado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 35) Then
            ' The branch filter has a code box and a name box but no enabling check box, unlike
            ' the optional filters that start at id 41.
            Me.Filial_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 36) Then
            Me.Filial_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 37) Then
            Me.Grid_Opcoes_Fixas = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 38) Then
            Me.Grid_Opcoes_Gerais = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 39) Then
            Me.Expandir = CType(target,JaltaRioControls.JaltaRioExpander)
            Return
        End If
        If (connectionId = 40) Then
            Me.Grid_Geral = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 41) Then
            ' From here on, each optional filter repeats one shape: an outer grid, an enabling
            ' check box, an inner grid, then one or more inputs. The customer filter takes ids 41
            ' to 45 and ends with a code box and a name box.
            Me.Grid_Geral_Cliente = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 42) Then
            Me.Check_Cliente = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 43) Then
            Me.Grid_Cliente = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 44) Then
            Me.Cliente_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 45) Then
            Me.Cliente_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 46) Then
            Me.Grid_Geral_Vendedor = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 47) Then
            Me.Check_Vendedor = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 48) Then
            Me.Grid_Vendedor = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 49) Then
            Me.Vendedor_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 50) Then
            Me.Vendedor_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 51) Then
            Me.Grid_Geral_Descricao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 52) Then
            Me.Check_Descricao = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 53) Then
            Me.Grid_Descricao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 54) Then
            Me.Descricao = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 55) Then
            Me.Grid_Geral_Caixa = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 56) Then
            Me.Check_Caixa = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 57) Then
            Me.Grid_Caixa = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 58) Then
            Me.Caixa_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 59) Then
            Me.Caixa_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 60) Then
            Me.Grid_Geral_Valor = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 61) Then
            Me.Check_Valor = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 62) Then
            Me.Grid_Valor = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 63) Then
            ' The value filter pairs a combo box of options with a numeric box, where most other
            ' filters use text inputs.
            Me.Valor_Opcoes = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 64) Then
            Me.Valor = CType(target,JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 65) Then
            Me.Grid_Geral_Vencimento = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 66) Then
            Me.Check_Vencimento = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 67) Then
            Me.Grid_Vencimento = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 68) Then
            ' Date filters (due, issue, receipt, protest and competence) each pair a start and an
            ' end date picker on consecutive ids, here 68 and 69.
            Me.Venc_Inicio = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 69) Then
            Me.Venc_Ate = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 70) Then
            Me.Grid_Geral_Emissao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 71) Then
            Me.Check_Emissao = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 72) Then
            Me.Grid_Emissao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 73) Then
            Me.Emissao_Inicio = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 74) Then
            Me.Emissao_Ate = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 75) Then
            ' The outer grid uses the settlement name, while its check box, inner grid and date
            ' pickers use the receipt names. A search for either name alone therefore finds only
            ' part of this filter.
            Me.Grid_Geral_Quitacao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 76) Then
            Me.Check_Recebimento = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 77) Then
            Me.Grid_Recebimento = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 78) Then
            Me.Rec_Inicio = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 79) Then
            Me.Rec_Ate = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 80) Then
            Me.Grid_Geral_Nota_Fiscal = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 81) Then
            Me.Check_Nota = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 82) Then
            Me.Grid_Nota = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 83) Then
            Me.Nota = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 84) Then
            Me.Grid_Geral_Cupom_Fiscal = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 85) Then
            Me.Check_Cupom = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 86) Then
            Me.Grid_Cupom = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 87) Then
            ' Like Valor at 64, the coupon input is a numeric box. The other single-input filters,
            ' such as Nota at 83 and Sequencia at 91, use text boxes.
            Me.Cupom = CType(target,JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 88) Then
            Me.Grid_Geral_Sequencia = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 89) Then
            Me.Check_Sequencia = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 90) Then
            Me.Grid_Sequencia = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 91) Then
            Me.Sequencia = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 92) Then
            Me.Grid_Geral_Nosso_Numero = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 93) Then
            Me.Check_Nosso_Numero = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 94) Then
            Me.Grid_Nosso_Numero = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 95) Then
            Me.Nosso_Numero = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 96) Then
            Me.Grid_Geral_Numero_Cartao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 97) Then
            Me.Check_Numero_Cartao = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 98) Then
            Me.Grid_Numero_Cartao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 99) Then
            Me.Numero_Cartao = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 100) Then
            Me.Grid_Geral_Numero_Cheque = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 101) Then
            Me.Check_Numero_Cheque = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 102) Then
            Me.Grid_Numero_Cheque = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 103) Then
            Me.Numero_Cheque = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 104) Then
            Me.Grid_Geral_Parcela = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 105) Then
            Me.Check_Parcela = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 106) Then
            Me.Grid_Parcela = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 107) Then
            Me.Parcela = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 108) Then
            Me.Grid_Geral_Data_Protestado = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 109) Then
            Me.Check_Data_Protestado = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 110) Then
            Me.Grid_Data_Protestado = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 111) Then
            Me.Prot_De = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 112) Then
            Me.Prot_Ate = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 113) Then
            Me.Grid_Geral_Administradora_Cartao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 114) Then
            Me.Check_Adm_Cartao = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 115) Then
            Me.Grid_Adm_Cartao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 116) Then
            Me.Adm_Cartao_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 117) Then
            Me.Adm_Cartao_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 118) Then
            Me.Grid_Geral_Bandeira = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 119) Then
            Me.Check_Bandeira = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 120) Then
            Me.Grid_Bandeira = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 121) Then
            Me.Bandeira_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 122) Then
            Me.Bandeira_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 123) Then
            Me.Grid_Geral_Lote_Cartao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 124) Then
            Me.Check_Cartao_Lote = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 125) Then
            Me.Grid_Cartao_Lote = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 126) Then
            Me.Cartao_Lote = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 127) Then
            ' The card batch filter has five elements instead of four. Besides the batch text box
            ' at 126, a second check box at 127 stands apart from the enabling one at 124.
            Me.Cartao_Sem_Lote = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 128) Then
            Me.Grid_Geral_Conta_Bancaria = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 129) Then
            Me.Check_Conta_Bancaria = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 130) Then
            Me.Grid_Conta_Bancaria = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 131) Then
            ' The bank account code box does not have the _Busca suffix that the other code and
            ' name pairs use, so any pattern based on names across these fields must allow for it.
            Me.Conta_Bancaria = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 132) Then
            Me.Conta_Bancaria_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 133) Then
            Me.Grid_Geral_Plano_Contas = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 134) Then
            Me.Check_Plano_Contas = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 135) Then
            Me.Grid_Plano_Contas = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 136) Then
            Me.Plano_Contas_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 137) Then
            Me.Plano_Contas_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 138) Then
            Me.Grid_Geral_Centro_Custos = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 139) Then
            Me.Check_Centro_Custos = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 140) Then
            Me.Grid_Centro_Custos = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 141) Then
            Me.Centro_Custos_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 142) Then
            Me.Centro_Custos_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 143) Then
            Me.Grid_Geral_Competencia = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 144) Then
            Me.Check_Competencia = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 145) Then
            Me.Grid_Competencia = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 146) Then
            Me.Competencia_Inicio = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 147) Then
            Me.Competencia_Ate = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 148) Then
            Me.Grid_Geral_Tipo_Conta = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 149) Then
            Me.Check_Tipo_Conta = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 150) Then
            Me.Grid_Tipo_Conta = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 151) Then
            Me.Tipo_Conta = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 152) Then
            ' The three items of the account type combo box, ids 152 to 154, are connected one by
            ' one, so each item is a field of its own.
            Me.Todos = CType(target,System.Windows.Controls.ComboBoxItem)
            Return
        End If
        If (connectionId = 153) Then
            Me.Real = CType(target,System.Windows.Controls.ComboBoxItem)
            Return
        End If
        If (connectionId = 154) Then
            Me.Prevista = CType(target,System.Windows.Controls.ComboBoxItem)
            Return
        End If
        If (connectionId = 155) Then
            Me.Grid_Geral_Banco = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 156) Then
            Me.Check_Banco = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 157) Then
            Me.Grid_Banco = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 158) Then
            Me.Banco_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 159) Then
            Me.Banco_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 160) Then
            Me.Grid_Geral_Fornecedor_Custodia = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 161) Then
            Me.Check_Fornecedor_Custodia = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 162) Then
            Me.Grid_Fornecedor_Custodia = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 163) Then
            Me.Fornecedor_Custodia_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 164) Then
            Me.Fornecedor_Custodia_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 165) Then
            ' The options menu is the only element that also gets a handler here, attached right
            ' after it is stored.
            Me.Menu_Opcoes = CType(target,System.Windows.Controls.Menu)
            
            #ExternalSource("..\..\Filtros\Tela_Financeiro_Contas_Busca_v2.xaml",1102)
            ' Registers Menu_Opcoes_Click on the menu itself for the bubbling MenuItem.Click
            ' routed event. A click on any menu item nested inside it, including the one at id
            ' 166, therefore reaches this single handler, which can tell items apart only through
            ' the event's source. The ExternalSource directive ties this statement to the markup
            ' file for the debugger.
            Me.Menu_Opcoes.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf Me.Menu_Opcoes_Click))
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 166) Then
            Me.MenuItem_Opcoes = CType(target,JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 167) Then
            Me.Menu_Configurar_Tela = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 168) Then
            ' The four footer buttons take the last ids, 168 to 171.
            Me.B_Buscar_Contas_Rec_Busca = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 169) Then
            Me.B_Limpar_Contas_Rec_Busca = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 170) Then
            Me.B_Cancelar_Contas_Rec_Busca = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 171) Then
            Me.B_Ler_Cheques_Rodape = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        ' Only an id outside 1 through 171 reaches this assignment, because every matching branch
        ' returns before it.
        Me._contentLoaded = true
    End Sub

    ''' <summary>
    ''' Converts an object to a Grid. A target that is not a Grid throws InvalidCastException, while
    ''' Nothing passes through as Nothing.
    ''' </summary>
    Private Shared Function ToGridElement(ByVal i As Object) As System.Windows.Controls.Grid
        Return CType(i, System.Windows.Controls.Grid)
    End Function

    ''' <summary>
    ''' Starts hiding the circular wait indicator and passes ShowNoRecordsDialog by AddressOf as a
    ''' callback. The no-records dialog appears whenever the animation routine invokes that
    ''' delegate; this method never shows it directly.
    ''' </summary>
    Private Sub HideCircularWaitAnimated()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 100, 0, True, AddressOf ShowNoRecordsDialog, False, Nothing)
    End Sub

    Private Sub ShowNoRecordsDialog()
        ' Shows a medium-sized modal dialog over the screen's content grid, with _Tela_Raiz_Pai as
        ' parent. The texts are Atenção and Nenhum registro encontrado., aligned to the center.
        ' Filial_Busca is passed as one of the dialog's control arguments.
        S9_Funcoes.Dialogo.Exibir(_Tela_Raiz_Pai, Tela_Em_Si_Contas_Rec_Busca, "Atenção", "Nenhum registro encontrado.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Filial_Busca, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
    End Sub

    ''' <summary>
    ''' Raises Concluiu_Pesquisa. If no handler is attached, RaiseEvent does nothing, so the call
    ''' has no effect when nobody listens.
    ''' </summary>
    Private Sub RaiseSearchCompleted()
        RaiseEvent Concluiu_Pesquisa()
    End Sub

    ''' <summary>
    ''' Same conversion as ToGridElement: Nothing passes through and a target that is not a Grid
    ''' throws InvalidCastException.
    ''' </summary>
    Private Shared Function ToGridElementAlt(ByVal i As Object) As System.Windows.Controls.Grid
        Return CType(i, System.Windows.Controls.Grid)
    End Function

    ''' <summary>
    ''' Raises Cancelou_Pesquisa. Like RaiseSearchCompleted, it does nothing when no handler is
    ''' attached.
    ''' </summary>
    Private Sub RaiseSearchCancelled()
        RaiseEvent Cancelou_Pesquisa()
    End Sub

    ''' <summary>
    ''' Focus returns False and leaves focus where it was when the radio button is not visible,
    ''' enabled or focusable. The result is discarded here, so a failed move goes unnoticed.
    ''' </summary>
    Private Sub FocusInstallmentGroup()
        Grupo_Parcelamentos.Focus()
    End Sub

    ''' <summary>
    ''' Turns photo lookup in the customer search on only for the template named
    ''' Busca_Completa_CliFor. Any other name, including Nothing, sets Pesquisar_Fotos to False, so
    ''' switching back to another template turns photos off again. _Pesquisa_Cliente and its
    ''' Controlador must exist before this handler runs.
    ''' </summary>
    Private Sub OnClientTemplateChanged(ByVal send As Object, ByVal Nome_Template As String)
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
    End Sub

    ''' <summary>
    ''' Same rule for the seller search, keyed on Busca_Completa_Funcionarios. For example, that
    ''' name gives True and any other template gives False. _Pesquisa_Vendedor and its Controlador
    ''' must exist first.
    ''' </summary>
    Private Sub OnSellerTemplateChanged(ByVal send As Object, ByVal Nome_Template As String)
        _Pesquisa_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub

    ''' <summary>
    ''' Casts a dependency object to CheckBox. Anything that is not a CheckBox or a subclass of it
    ''' throws InvalidCastException.
    ''' </summary>
    Private Shared Function ToCheckBox(ByVal Check As System.Windows.DependencyObject) As System.Windows.Controls.CheckBox
        Return CType(Check, System.Windows.Controls.CheckBox)
    End Function

    ''' <summary>
    ''' IsChecked is a nullable Boolean, and GetValueOrDefault maps its Nothing state, the
    ''' indeterminate state of a three-state box, to False. So True gives True, and both False and
    ''' Nothing give False. Passing Nothing as the box throws NullReferenceException.
    ''' </summary>
    Private Shared Function IsCheckBoxChecked(ByVal Check As System.Windows.Controls.CheckBox) As Boolean
        Return Check.IsChecked.GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Returns the box's TabIndex. The WPF default is Integer.MaxValue, so when tab indexes are
    ''' used as a sort key, a box without an explicit index sorts after every box that has one.
    ''' </summary>
    Private Shared Function GetCheckBoxTabIndex(ByVal Check As System.Windows.Controls.CheckBox) As Integer
        Return Check.TabIndex
    End Function

    ''' <summary>
    ''' Same cast as ToCheckBox: anything that is not a CheckBox throws InvalidCastException.
    ''' </summary>
    Private Shared Function ToCheckBoxAlt(ByVal Check As System.Windows.DependencyObject) As System.Windows.Controls.CheckBox
        Return CType(Check, System.Windows.Controls.CheckBox)
    End Function

    ''' <summary>
    ''' Same rule as IsCheckBoxChecked: the indeterminate Nothing state counts as unchecked.
    ''' </summary>
    Private Shared Function IsCheckBoxCheckedAlt(ByVal Check As System.Windows.Controls.CheckBox) As Boolean
        Return Check.IsChecked.GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Same as GetCheckBoxTabIndex, including Integer.MaxValue for a box whose index was never set.
    ''' </summary>
    Private Shared Function GetCheckBoxTabIndexAlt(ByVal Check As System.Windows.Controls.CheckBox) As Integer
        Return Check.TabIndex
    End Function

    ''' <summary>
    ''' Casts to Control, the base of check boxes, text boxes and buttons. Panels such as Grid and
    ''' elements such as TextBlock are not Controls, so passing one throws InvalidCastException.
    ''' </summary>
    Private Shared Function ToControl(ByVal I As System.Windows.DependencyObject) As System.Windows.Controls.Control
        Return CType(I, System.Windows.Controls.Control)
    End Function

    ''' <summary>
    ''' Reads TabIndex through the Control base, so any control, not only a check box, can be
    ''' ordered by tab position. An unset index again reads as Integer.MaxValue.
    ''' </summary>
    Private Shared Function GetControlTabIndex(ByVal I As System.Windows.Controls.Control) As Integer
        Return I.TabIndex
    End Function

    ''' <summary>
    ''' Focuses the button stored at id 168. Before Connect has reached that id the field is
    ''' Nothing, and this call throws NullReferenceException.
    ''' </summary>
    Private Sub FocusSearchButton()
        B_Buscar_Contas_Rec_Busca.Focus()
    End Sub

    ''' <summary>
    ''' Same focus move as FocusSearchButton, with the same need for the field to be connected
    ''' first.
    ''' </summary>
    Private Sub FocusSearchButtonAlt()
        B_Buscar_Contas_Rec_Busca.Focus()
    End Sub

    ''' <summary>
    ''' Starts the controller's search with the fixed arguments True and False. Controlador has to
    ''' be set before this runs, or the call throws NullReferenceException.
    ''' </summary>
    Private Sub RunSearch()
        Controlador.Pesquisar(True, False)
    End Sub

    ''' <summary>
    ''' Same focus move as FocusInstallmentGroup, and the return value of Focus is likewise ignored.
    ''' </summary>
    Private Sub FocusInstallmentGroupAlt()
        Grupo_Parcelamentos.Focus()
    End Sub

    ''' <summary>
    ''' Focuses the Numero element of _Pesquisa_Carne. This throws NullReferenceException if
    ''' _Pesquisa_Carne or its Numero is Nothing.
    ''' </summary>
    Private Sub FocusCarneNumber()
        _Pesquisa_Carne.Numero.Focus()
    End Sub

    ''' <summary>
    ''' Same as FocusCarneNumber, with the same dependence on _Pesquisa_Carne being set.
    ''' </summary>
    Private Sub FocusCarneNumberAlt()
        _Pesquisa_Carne.Numero.Focus()
    End Sub

End Class
