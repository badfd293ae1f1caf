Imports System.Windows.Controls

Partial Public Class DesignerHostControl
    Inherits UserControl

#Region "Atributos"


#End Region

#Region "Eventos"

#End Region

#Region "Propriedades"

#End Region

#Region "Contrutores"

#End Region

#Region "Metodos"


#End Region

#Region "Interfaces"

#End Region

#Region "Funcoes"
#End Region

End Class
