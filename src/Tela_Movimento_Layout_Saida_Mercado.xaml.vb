' Declares part of a WPF dockable screen class that derives from JaltaRioTela_Acoplavel,
' implements property-change notification, XAML component connection and several screen
' interfaces, and holds its state as fields used by the class's other partial declarations.
Imports S9_Classes
Imports S9_Ambiente.Enumerador
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Media
Imports JaltaRioControls
Imports JaltaRio_Boletos
Imports Xceed.Wpf.AvalonDock.Layout
Imports System.Windows.Markup
Imports S9_Email

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal, S9_Classes.ITEF_Envio_Nota, System.Windows.Markup.IComponentConnector

#Region "Variáveis"

    ''' <summary>
    ''' Private fields here are visible to every partial declaration of this class but not to
    ''' derived classes.
    ''' </summary>
    Private _Tela_Saidas_Configuracoes As Tela_Saidas_Configuracoes

    Protected _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs

#End Region

#Region "Propriedades"

    Protected Acao_Apos_Ticket As S9_Funcoes.Dialogo.CallBack_Opcional

    Protected _Ordem_Vendedor_Inicial As Integer

    Private _Editando As Boolean

    ''' <summary>
    ''' A WPF DoubleAnimation changes one Double dependency property over time; Protected, so
    ''' derived screens can reuse this instance.
    ''' </summary>
    Protected _Animacao_Tamanho As System.Windows.Media.Animation.DoubleAnimation

    Protected _Mostrar_Confirmacao As Boolean

    ''' <summary>
    ''' Protected, so derived screens can read or set this screen-type value.
    ''' </summary>
    Protected _Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento

#End Region

#Region "Propriedades de Configuração do tipo de Movimento"



#End Region

#Region "Variaveis de Controle de Logica"

    Private _Animando_Menu_Superior As Boolean

    Private _Altura_Anterior_Faixa_Grande As Double

    Private _Exibir_Detalhes_Cli_For As Boolean

    Private _Exibir_Detalhes_Operacao As Boolean

    Private _Exibir_Custo As Boolean

#End Region

#Region "Controles"


#End Region

End Class
