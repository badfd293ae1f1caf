Imports Xceed.Wpf.DataGrid
Imports S9_Excecao.Excecoes
Imports S9_DirtyChecker
Imports S9_Classes
Imports S9_Recursos
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports System.Windows.Media.Animation


Partial Public Class UC_Movimento_Importar_XML
    Inherits UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Eventos"


#End Region

#Region "Atributos"

#End Region

#Region "Propriedades"


#End Region

#Region "Contrutores"

#End Region

#Region "Metodos"

#End Region

#Region "Interfaces"

    ''' <summary>
    ''' Declared to satisfy INotifyPropertyChanged so WPF bindings can subscribe. Raise it with
    ''' the property name whenever a bound property changes.
    ''' </summary>

#End Region

#Region "Funcoes"

#End Region

End Class
