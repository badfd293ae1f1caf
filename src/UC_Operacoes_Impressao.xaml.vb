Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Printing tab of the operations screen (bound to the operations controller): the ticket of the
''' movements of the operation is either the branch register's default or the layout chosen here
''' (searched among the ticket layouts with the magnifier); the ticket screen can be shown before
''' printing.
''' </summary>
Public Class UC_Operacoes_Impressao

    Private _Busca_Layout As Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)

    Private Sub Usar_Seguinte_Modelo_Mudou() Handles Usar_Seguinte_Modelo.Checked, Usar_Seguinte_Modelo.Unchecked
        Ticket_Padrao_Filiais.IsChecked = Not Usar_Seguinte_Modelo.IsChecked
    End Sub

    Private Sub UC_Operacoes_Impressao_Loaded() Handles Me.Loaded, Me.DataContextChanged
        Usar_Seguinte_Modelo_Mudou()
        Mostrar_Nome_Layout()
    End Sub

    Private Sub Mostrar_Nome_Layout()
        If DataContext Is Nothing OrElse DataContext.Linha Is Nothing Then Exit Sub
        Dim Ordem As Integer = DataContext.Linha.Ordem_Layout_Impressao_Ticket
        Using Contexto As New S9DbContext
            Layout_Ticket.Text = (From L In Contexto.Set(Of Layout_Impressao)() Where L.Ordem = Ordem Select L.Nome).FirstOrDefault()
        End Using
    End Sub

    Private Sub Layout_Ticket_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Layout_Ticket.Clicou_Lupa

        Dim Tela = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Operacoes)(Me, Nothing)
        If Tela Is Nothing Then Exit Sub

        Dim Tipos = {Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Ticket_Matricial).ToString(),
                     Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Ticket_Nao_Fiscal).ToString()}

        _Busca_Layout = New Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela.Tela_Raiz, Tela.Tela_Em_Si, "Layouts de Ticket - Busca", Layout_Ticket,
                                                                                      Det:=Function(L) Tipos.Contains(L.Tipo_Layout),
                                                                                      Coluna_Ordenar:={"Nome", "Ordem"}, Colunas_Visiveis:={"Nome"})
        AddHandler _Busca_Layout.Selecionou_Entidade, Sub(Layouts As List(Of Layout_Impressao))
                                                          If Layouts Is Nothing OrElse Layouts.Count = 0 Then Exit Sub
                                                          DataContext.Linha.Ordem_Layout_Impressao_Ticket = Layouts(0).Ordem
                                                          Layout_Ticket.Text = Layouts(0).Nome
                                                      End Sub

    End Sub

End Class
