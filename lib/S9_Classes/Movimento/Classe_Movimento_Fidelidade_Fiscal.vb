''' <summary>
''' The loyalty points of a sale: the points the customer used in it and the points it earned him, as they were
''' when the sale was read (Guardar) and as they stand now. Houve_Altercao_Pontuacao tells whether they changed.
''' </summary>
Public Class Classe_Movimento_Fidelidade_Fiscal

    Private _Pontos_Utilizados_Originais As Decimal
    Private _Pontos_Acumulados_Originais As Decimal

    ''' <summary>The points the customer used in this sale.</summary>
    Public Property Pontos_Utilizados As Decimal

    ''' <summary>The points this sale earned the customer.</summary>
    Public Property Pontos_Acumulados As Decimal

    ''' <summary>Takes the points as they stand as the sale's stored ones (after reading or writing the sale).</summary>
    Public Sub Guardar()
        _Pontos_Utilizados_Originais = Pontos_Utilizados
        _Pontos_Acumulados_Originais = Pontos_Acumulados
    End Sub

    ''' <summary>Whether the points used or earned in the sale changed since it was read or written.</summary>
    Public Function Houve_Altercao_Pontuacao() As Boolean
        Return Pontos_Utilizados <> _Pontos_Utilizados_Originais OrElse Pontos_Acumulados <> _Pontos_Acumulados_Originais
    End Function

End Class
