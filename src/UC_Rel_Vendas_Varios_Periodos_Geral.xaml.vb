' Backs the filter tab of a multi-period sales report: branch and supplier lookups, adding date
' intervals through a popup, and removing the selected intervals after a confirmation. The date
' list itself is held by the parent screen's Controlador. This control only opens dialogs and
' forwards results to it, so Tela_Pai must be resolvable before any handler runs. Removal runs in
' two steps: the button stores a confirmation dialog in a WithEvents field, and that dialog's
' completion handler does the actual removal.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading

Imports Xceed.Wpf.DataGrid
Imports Xceed.Wpf.DataGrid.Export

Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Controles
Imports S9_Funcoes.Validar_Tela
Imports S9_Funcoes.ConectionPool
Imports S9_Funcoes.Formatacao

Imports S9_Classes.Classe_Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Extensions

Public Class UC_Rel_Vendas_Varios_Periodos_Geral : Inherits UserControl

    Private WithEvents _Dlg_Apagar_Filiais As Dialogo
    Private _Tela_Pai As Tela_Rel_Vendas_Varios_Periodos

#Region " Propriedades "

    Public Property Tela_Pai As Tela_Rel_Vendas_Varios_Periodos
        Get
            ' Resolved lazily from the visual tree on first read and then cached. If the control
            ' is not yet inside that screen the result stays Nothing and the search is repeated on
            ' the next read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Vendas_Varios_Periodos)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Vendas_Varios_Periodos)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region " Aba Filtro "
#Region " Dados Relatório "
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Text_Filial, False, False, , Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' The lambda limits the supplier search to records whose Tipo is "F".
        Tela_Pai.Controlador.Detalhe_Fornecedor.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Fornecedores - Busca", Check_Trocar, Nothing, Text_Fornecedor.Text, Function(A) A.Tipo = "F", Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Text_Fornecedor, False, False, , Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region " Datas "
    Private Sub B_Adicionar_Data_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Data.Click

        ' The limit is checked before the popup opens, so a seventh interval is never offered.
        If Tela_Pai.Controlador.Lista_Datas.Count = 6 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "É possível adicionar apenas 6 intervalos de datas.", Nothing, Nothing, False, "", , Nothing, B_Adicionar_Data, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim UC_Adicionar_Datas As New UC_Adicionar_Datas(Me)
        Modulo_Animacoes.Exibir_Tela(UC_Adicionar_Datas, Tela_Pai.Tela_Raiz, Tela_Em_Si)

        ' Handlers run in the order added: the controller stores the interval first, then the
        ' popup is hidden, then focus returns to the button.
        AddHandler UC_Adicionar_Datas.Data_Adicionada, AddressOf Tela_Pai.Controlador.Adicionar_Datas
        AddHandler UC_Adicionar_Datas.Data_Adicionada, Sub() Modulo_Animacoes.Ocultar_Tela(UC_Adicionar_Datas)
        AddHandler UC_Adicionar_Datas.Fechou_Sem_Adicionar, Sub() Modulo_Animacoes.Ocultar_Tela(UC_Adicionar_Datas)
        ' Focus is queued at Background priority so it runs after the popup has been hidden.
        AddHandler UC_Adicionar_Datas.Data_Adicionada, Sub() Dispatcher.BeginInvoke(Sub() B_Adicionar_Data.Focus(), DispatcherPriority.Background)
        AddHandler UC_Adicionar_Datas.Fechou_Sem_Adicionar, Sub() Dispatcher.BeginInvoke(Sub() B_Adicionar_Data.Focus(), DispatcherPriority.Background)

    End Sub

    Private Sub B_Apagar_Datas_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Datas.Click

        If Lista_Datas.SelectedItems.Count = 0 Then
            ' Used only as a notice; no answer is read from it, so it is not kept in a field.
            Dim Dlg_Aviso As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um intervalo de data para remover.", Nothing, Nothing, False, "", , Nothing, B_Apagar_Datas, False, "", True, False)
            Exit Sub
        End If

        ' Assigning to the WithEvents field is what connects this dialog to the handler below;
        ' "Não" is the default answer.
        _Dlg_Apagar_Filiais = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover o(s) intervalo(s) de datas selecionada(s) ?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", , Nothing, B_Apagar_Datas, False, "", True, False)

    End Sub

    Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Filiais.Dialogo_Concluido

        ' Any button other than "Não" goes ahead with removal.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim _Lista_Datas_Selecionadas As New List(Of Classe_Vendas_Por_Periodo_Relatorio_Datas)
        ' The selection is copied first so the loop does not walk SelectedItems while the removals
        ' change it.
        _Lista_Datas_Selecionadas.AddRange((From A As Classe_Vendas_Por_Periodo_Relatorio_Datas In Lista_Datas.SelectedItems Select A))

        For Each _Data In _Lista_Datas_Selecionadas
            Tela_Pai.Controlador.Remove_Data(_Data)
        Next

    End Sub

#End Region
#End Region

End Class
