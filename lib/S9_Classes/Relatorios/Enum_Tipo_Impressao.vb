Namespace Relatorios

    ''' <summary>How a report is delivered, as the screen of choice of printing returns it (the same values as Classes.Enum_Tipo_Impressao).</summary>
    Public Enum Enum_Tipo_Impressao
        Nao_Informado
        Tela
        Impresso
        PDF
        Excel
        Word_Matricial
        Word_X
    End Enum

End Namespace
