' Declares only private parameterless delegate types, grouped into regions for the filter-text,
' focus, report-loading, date, button and contact routines. A Sub() lambda converts to any of
' them, which gives Dispatcher.BeginInvoke the concrete delegate it requires.
Imports System.Windows.Controls.Primitives
Imports S9_Relatorios
Imports S9_Classe_Dados

Partial Public Class Tela_Rel_Contas_Receber_Cheques_Emissao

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

    Private Delegate Sub Delegate_Foco_Cheque_Emissao()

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

#Region " Botões Pesquisar , Fechar e Limpar "

    Private Delegate Sub Delegate_Pesquisar()


#End Region

#Region " Métodos para inserir um contato na lista auxiliar "

    ''' <summary>
    ''' Carregar_Contato is a delegate type, not a method, and unlike its neighbours it has no
    ''' Delegate_ prefix.
    ''' </summary>
    Private Delegate Sub Carregar_Contato()

#End Region

End Class
