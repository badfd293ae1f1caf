' Declares only private parameterless delegate types, grouped into regions for filter texts,
' focus, month selection, date passing, month change and buttons. Each can be the target of a
' Sub() lambda, which gives Dispatcher.BeginInvoke the concrete delegate it takes.
Imports System.Windows.Controls.Primitives
Imports S9_Relatorios
Imports S9_Classe_Dados

Partial Public Class Tela_Relatorio_Contas_Receber_Cartao_Credito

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

#Region " Métodos para Focar na primeira Textbox "

    Private Delegate Sub Delegate_Foco_Contas_A_Receber_Cartao()

#End Region

#Region " Métodos para selecionar mes corrente "

    Private Delegate Sub Delegate_Selecionar_Mes_Data()

#End Region

#Region " Métodos para passar a data "

    Private Delegate Sub Delegate_Passar_Data()

#End Region

#Region " Mes_Mudou "

    ''' <summary>
    ''' Delegate_Mes_Mudou sits in its own region, apart from the month-selection and date-passing
    ''' delegates declared above it.
    ''' </summary>
    Private Delegate Sub Delegate_Mes_Mudou()

#End Region

#Region " Métodos "

    Private Delegate Sub Delegate_Ativar_Botoes()

    Private Delegate Sub Delegate_Nome_Tela()


#End Region

#Region " Botões Pesquisar, Fechar e Limpar "

    Private Delegate Sub Delegate_Pesquisar()

#End Region

End Class
