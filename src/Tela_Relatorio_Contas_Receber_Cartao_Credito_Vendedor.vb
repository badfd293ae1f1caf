' Declares only private parameterless delegate types for this screen, grouped by the routine each
' serves: filter texts, control fields, report loading, month selection, date passing and buttons.
' Any Sub() lambda converts to one of them, which lets UI work be wrapped for the dispatcher.
Imports System.Windows.Controls.Primitives
Imports S9_Relatorios
Imports S9_Classe_Dados

Partial Public Class Tela_Relatorio_Contas_Receber_Cartao_Credito_Vendedor

#Region " Métodos dos Textos dos Filtros "


    Private Delegate Sub Delegate_Frases()



#End Region

#Region " Métodos "


#End Region

#Region " Delegates "


#End Region

#Region " Métodos das Telas "

    Private Delegate Sub Delegate_Campos_Controles()


#End Region

#Region " Métodos do Carregar_Relatorios "

    Private Delegate Sub Delegate_Carregar_Relatorio()

#End Region

#Region " Métodos para selecionar mes corrente "

    Private Delegate Sub Delegate_Selecionar_Mes_Data()

#End Region

#Region " Métodos para passar a data "

    Private Delegate Sub Delegate_Passar_Data()

#End Region

#Region " Métodos "

    Private Delegate Sub Delegate_Ativar_Botoes()

    Private Delegate Sub Delegate_Nome_Tela()

#End Region

#Region " Botões Pesquisar, Fechar e Limpar "

    ''' <summary>
    ''' Delegate_Pesquisar is the only delegate declared in the region for the search, close and
    ''' clear buttons.
    ''' </summary>
    Private Delegate Sub Delegate_Pesquisar()


#End Region

End Class
