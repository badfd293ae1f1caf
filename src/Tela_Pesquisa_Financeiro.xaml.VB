Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Funcoes_Controles
Imports S9_Classes
Imports S9_Funcoes.Funcoes_Controles.S9_E_Visual_Tree_Helper
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRioControls

Partial Public Class AccountsSearchScreen
    Inherits UserControl

    Public Delegate Sub CallBack()
    Public Delegate Sub Cancelou_PesquisaEventHandler()
    Public Delegate Sub Concluiu_PesquisaEventHandler()

    Private Sub PreencherDetalheFornecedorCustodia(Cancelado As Boolean, Entidade_Selecionada As Cli_For)
        If Entidade_Selecionada IsNot Nothing Then
            CType(Controlador.Pesquisa_Filtro.Detalhe_Fornecedor_Custodia, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = True
            CType(Controlador.Pesquisa_Filtro.Detalhe_Fornecedor_Custodia, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Chave = Entidade_Selecionada.Codigo
            CType(Controlador.Pesquisa_Filtro.Detalhe_Fornecedor_Custodia, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Salvar = Entidade_Selecionada.Ordem
            CType(Controlador.Pesquisa_Filtro.Detalhe_Fornecedor_Custodia, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Detalhe = Entidade_Selecionada.Nome
            CType(Controlador.Pesquisa_Filtro.Detalhe_Fornecedor_Custodia, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = False
        End If
    End Sub

    Private Shared Function IsCheckBoxChecked(L As JaltaRioCheckBox) As Boolean
        Return (L.IsChecked = True).GetValueOrDefault()
    End Function

    Private Sub OnGrupoParcelamentosChecked(sender As Object, e As RoutedEventArgs) Handles Grupo_Parcelamentos.Checked
        Grupo_Parcelamentos_Checked()
    End Sub

    Private Sub OnGrupoParcelamentosUnchecked(sender As Object, e As RoutedEventArgs) Handles Grupo_Parcelamentos.Unchecked
        Grupo_Parcelamentos_Unchecked()
    End Sub

    Private Sub OnFormaPagamentoParcelamentosChecked(sender As Object, e As RoutedEventArgs) Handles Formas_Pagamento_Boleto.Checked
        Forma_Pagamento_Parcelamentos_Checked()
    End Sub

    Private Sub OnFormaPagamentoParcelamentosCheckedAlt(sender As Object, e As RoutedEventArgs) Handles Formas_Pagamento_Carne.Checked
        Forma_Pagamento_Parcelamentos_Checked()
    End Sub

    Private Sub OnFormaPagamentoParcelamentosCheckedSecond(sender As Object, e As RoutedEventArgs) Handles Formas_Pagamento_Carteira.Checked
        Forma_Pagamento_Parcelamentos_Checked()
    End Sub

    Private Sub OnGrupoCartoesChecked(sender As Object, e As RoutedEventArgs) Handles Grupo_Cartoes.Checked
        Grupo_Cartoes_Checked()
    End Sub

    Private Sub OnGrupoCartoesUnchecked(sender As Object, e As RoutedEventArgs) Handles Grupo_Cartoes.Unchecked
        Grupo_Cartoes_Unchecked()
    End Sub

    Private Sub OnFormaPagamentoCartoesChecked(sender As Object, e As RoutedEventArgs) Handles Formas_Pagamento_Cartao_Credito.Checked
        Forma_Pagamento_Cartoes_Checked()
    End Sub

    Private Sub OnFormaPagamentoCartoesCheckedAlt(sender As Object, e As RoutedEventArgs) Handles Formas_Pagamento_Cartao_Debito.Checked
        Forma_Pagamento_Cartoes_Checked()
    End Sub

    Private Sub OnFormaPagamentoCartoesCheckedSecond(sender As Object, e As RoutedEventArgs) Handles Formas_Pagamento_Convenio.Checked
        Forma_Pagamento_Cartoes_Checked()
    End Sub

    Private Sub OnGrupoChequesChecked(sender As Object, e As RoutedEventArgs) Handles Grupo_Cheques.Checked
        Grupo_Cheques_Checked()
    End Sub

    Private Sub OnChequeButtonClick(sender As Object, e As RoutedEventArgs) Handles B_Cheque.Click
        B_Cheque_Click()
    End Sub

    Private Sub OnClienteBuscaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Cliente_Busca.IsVisibleChanged
        Cliente_Busca_IsVisibleChanged()
    End Sub

    Private Sub OnVendedorBuscaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Vendedor_Busca.IsVisibleChanged
        Vendedor_Busca_IsVisibleChanged()
    End Sub

    Private Sub OnDescricaoVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Descricao.IsVisibleChanged
        Descricao_IsVisibleChanged()
    End Sub

    Private Sub OnCaixaBuscaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Caixa_Busca.IsVisibleChanged
        Caixa_Busca_IsVisibleChanged()
    End Sub

    Private Sub OnValorOpcoesVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Valor_Opcoes.IsVisibleChanged
        Valor_Opcoes_IsVisibleChanged()
    End Sub

    Private Sub OnVencInicioVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Venc_Inicio.IsVisibleChanged
        Venc_Inicio_IsVisibleChanged()
    End Sub

    Private Sub OnEmissaoInicioVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Emissao_Inicio.IsVisibleChanged
        Emissao_Inicio_IsVisibleChanged()
    End Sub

    Private Sub OnRecInicioVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Rec_Inicio.IsVisibleChanged
        Rec_Inicio_IsVisibleChanged()
    End Sub

    Private Sub OnNotaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Nota.IsVisibleChanged
        Nota_IsVisibleChanged()
    End Sub

    Private Sub OnCupomVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Cupom.IsVisibleChanged
        Cupom_IsVisibleChanged()
    End Sub

    Private Sub OnSequenciaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Sequencia.IsVisibleChanged
        Sequencia_IsVisibleChanged()
    End Sub

    Private Sub OnNossoNumeroVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Nosso_Numero.IsVisibleChanged
        Nosso_Numero_IsVisibleChanged()
    End Sub

    Private Sub OnNumeroCartaoVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Numero_Cartao.IsVisibleChanged
        Numero_Cartao_IsVisibleChanged()
    End Sub

    Private Sub OnNumeroChequeVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Numero_Cheque.IsVisibleChanged
        Numero_Cheque_IsVisibleChanged()
    End Sub

    Private Sub OnParcelaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Parcela.IsVisibleChanged
        Parcela_IsVisibleChanged()
    End Sub

    Private Sub OnProtDeVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Prot_De.IsVisibleChanged
        Prot_De_IsVisibleChanged()
    End Sub

    Private Sub OnAdmCartaoBuscaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Adm_Cartao_Busca.IsVisibleChanged
        Adm_Cartao_Busca_IsVisibleChanged()
    End Sub

    Private Sub OnBandeiraBuscaVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Bandeira_Busca.IsVisibleChanged
        Bandeira_Busca_IsVisibleChanged()
    End Sub

    Private Sub OnCartaoLoteVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Cartao_Lote.IsVisibleChanged
        Cartao_Lote_IsVisibleChanged()
    End Sub

    Private Sub OnBuscarContasRecBuscaClick(sender As Object, e As RoutedEventArgs) Handles B_Buscar_Contas_Rec_Busca.Click
        B_Buscar_Contas_Rec_Busca_Click()
    End Sub

    Private Sub OnLimparContasRecBuscaClick(sender As Object, e As RoutedEventArgs) Handles B_Limpar_Contas_Rec_Busca.Click
        B_Limpar_Contas_Rec_Busca_Click()
    End Sub

    Private Sub OnCancelarContasRecBuscaClick(sender As Object, e As RoutedEventArgs) Handles B_Cancelar_Contas_Rec_Busca.Click
        B_Cancelar_Contas_Rec_Busca_Click()
    End Sub

    Private Sub OnChequeButtonClickAlt(sender As Object, e As RoutedEventArgs) Handles B_Ler_Cheques_Rodape.Click
        B_Cheque_Click()
    End Sub

    Friend Class FilterState
        Public TagValue As String

        Public Function IsGeralGrid(i As Grid) As Boolean
            Return i.Tag = TagValue And i.Name Like "Grid_Geral_*"
        End Function
    End Class

    Friend Class FieldRemovalState
        Public AllowedGridNames As List(Of String)

        Public Function IsAllowedGrid(i As Grid) As Boolean
            Return AllowedGridNames.Contains(i.Name)
        End Function
    End Class

    Friend Class HideScreenState
        Public OnComplete As CallBack
        Public Owner As AccountsSearchScreen

        Public Sub FadeOutScreen()
            Modulo_Animacoes.Ocultar_Tela(Owner, 150, 0, True, AddressOf FadeOutSpinner, False, Nothing)
        End Sub

        Public Sub FadeOutSpinner()
            Modulo_Animacoes.Ocultar_Tela(Owner.Espera_Circular, 100, 0, True, AddressOf InvokeCompletion, False, Nothing)
        End Sub

        Public Sub InvokeCompletion()
            OnComplete.Invoke()
        End Sub
    End Class

    Friend Class CheckBoxHolder
        Public CheckBox As System.Windows.Controls.CheckBox

        Public Sub New(other As CheckBoxHolder)
            If other IsNot Nothing Then
                CheckBox = other.CheckBox
            End If
        End Sub

        Public Function IsNotCheckBox(I As Control) As Boolean
            Return Not I.Equals(CheckBox)
        End Function
    End Class

    Friend Class ChequeSearchClosure
        Public Target As Control

        Public Sub FocusTarget()
            Target.Focus()
        End Sub
    End Class

    Friend Class SupplierSearchHolder
        Public ParentScreen As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)

        Public Sub OnTemplateChanged(send As Object, Nome_Template As String)
            ParentScreen.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        End Sub
    End Class

End Class
