Imports System.Drawing

''' <summary>
''' The picture printed at the top of a report (the branch's logo, set by Relatorio.Aplica_Imagem):
''' the image file and the place (Location) and size (Size, in inches) it takes.
''' </summary>
Public Class Imagem_Relatorio

    Public Property Caminho As String
    Public Property Location As New PointF(0, 0)
    Public Property Size As New SizeF(1.5F, 0.75F)

End Class
