' Declares only private delegate types for this partial screen, each wrapping a parameterless Sub,
' grouped into regions by the routine they serve. Several regions, such as the methods and
' delegates ones, are empty here.
Partial Public Class ReceivableOverdueReportScreen

#Region " Métodos dos Textos dos Filtros "

    ''' <summary>
    ''' Dispatcher.BeginInvoke takes a System.Delegate, and a lambda needs a concrete delegate type
    ''' like this one before it can be passed there.
    ''' </summary>
    Private Delegate Sub Delegate_Frases()

#End Region

#Region " Métodos "


#End Region

#Region " Delegates "


#End Region

#Region " Métodos das Telas "

    Private Delegate Sub Delegate_Campos_Controles()

#End Region

#Region " Métodos para Focar na primeira Textbox "

    Private Delegate Sub Delegate_Foco_Contas_A_Receber_App()

#End Region

#Region " Métodos do Carregar_Relatorios "

    Private Delegate Sub Delegate_Carregar_Relatorio()

#End Region

#Region " Métodos da ordenação das tabs "

    Private Delegate Sub Delegate_Ordenacao_Paginas_Tabcontrol()

#End Region

#Region " Métodos "

    Private Delegate Sub Delegate_Ativar_Botoes()

    Private Delegate Sub Delegate_Nome_Tela()

#End Region

#Region " Botões Pesquisar, Fechar e Limpar "

    Private Delegate Sub Delegate_Pesquisar()

#End Region

End Class
