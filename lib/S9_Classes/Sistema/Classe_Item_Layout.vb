Imports System.Windows.Media

''' <summary>
''' A field that can be placed on a configurable print layout: its name, the table and column it
''' prints, its size in millimetres, its group and the colours it is drawn with on the layout grid.
''' </summary>
Public Class Classe_Item_Layout

    Public Property Campo_Nome As String
    Public Property Tabela_Banco As String
    Public Property Campo_Banco As String
    ''' <summary>Kind of field: a code of Classe_Layout_Impressao.Tipos_Campo.</summary>
    Public Property Tipo_Campo As String
    Public Property Grupo_Layout As String
    Public Property Largura As Integer
    Public Property Altura As Integer = 5
    ''' <summary>Rotation in degrees (0, 90, 180, 270).</summary>
    Public Property Orientacao As Integer
    Public Property Cor As Brush = Brushes.Aqua
    Public Property Cor_Fonte As Brush = Brushes.Black
    Public Property Cor_Fonte_Invertida As Boolean

    ''' <summary>The list boxes show the field by its name.</summary>
    Public Overrides Function ToString() As String
        Return Campo_Nome
    End Function

End Class
