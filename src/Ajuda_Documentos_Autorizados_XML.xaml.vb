Imports System.Windows.Controls.Primitives

''' <summary>
''' XML e-mail documents help popup; name must match its XAML x:Class.
''' </summary>
Public Class Ajuda_Documentos_Autorizados_XML

End Class
