Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports System.ComponentModel
Imports System.Xaml
Imports System.Windows.Markup
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports System.Linq.Dynamic
Imports JaltaRioControls.JaltaRioDatePicker
Imports TXTextControl
Imports S9_Boleto.JaltaRio_Boleto

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal

#Region "1 Inicio CamposPropriedades"

#Region "1.7.1 Menu"

#Region "1.7.1.1 Carne"

#End Region

#Region "1.7.1.2 Saida e Orcamento"

#End Region

#Region "1.7.1.3 Transferencia"

#End Region

#Region "1.7.1.4 Menu Inferior"

#End Region

#End Region

#Region "1.7.8 Menu Fiscal"

#End Region

#End Region

End Class
