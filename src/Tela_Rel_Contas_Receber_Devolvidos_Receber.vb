' Declares only private parameterless delegate types for this screen, grouped by the routine each
' serves: filter texts, coupon printing, focus, report loading, month and date handling, buttons,
' contacts and clearing a searched report. Any Sub() lambda converts to them, so they can wrap UI
' work passed to the dispatcher.
Imports System.Windows.Controls.Primitives
Imports S9_Relatorios
Imports S9_Classe_Dados

Partial Public Class Tela_Rel_Contas_Receber_Devolvidos_Receber

#Region " Métodos dos Textos dos Filtros "

    Private Delegate Sub Delegate_Frases()

#End Region

#Region " Delegates do método de impressão cupom "

    ''' <summary>
    ''' This delegate is declared in its own region for the coupon print routine, separate from the
    ''' Pesquisar and Fechar button delegates.
    ''' </summary>
    Private Delegate Sub Delegate_Tela_Imprimir()

#End Region

#Region " Métodos "


#End Region

#Region " Delegates "


#End Region

#Region " Métodos das Telas "

    Private Delegate Sub Delegate_Campos_Controles()

#End Region

#Region " Métodos para Focar na primeira Textbox "

    Private Delegate Sub Delegate_Foco_Devolvidos_Receber()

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

#Region " Mes_Mudou "

    Private Delegate Sub Delegate_Mes_Mudou()

#End Region

#Region " Métodos "

    Private Delegate Sub Delegate_Ativar_Botoes()

    Private Delegate Sub Delegate_Nome_Tela()

#End Region

#Region " Botões Pesquisar, Fechar e Limpar "


    Private Delegate Sub Delegate_Pesquisar()

    Private Delegate Sub Delegate_Fechar()

#End Region

#Region " Métodos para inserir um contato na lista auxiliar "

    ''' <summary>
    ''' Despite its verb-like name and missing Delegate_ prefix, Carregar_Contato is a delegate
    ''' type, not a method.
    ''' </summary>
    Private Delegate Sub Carregar_Contato()

#End Region

#Region " Métodos para Data "

    Private Delegate Sub Delegate_Limpar_Relatorio_Pesquisado()


#End Region

End Class
