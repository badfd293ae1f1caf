Namespace Enumerados

    ''' <summary>What the screen of choice of printing (Tela_Selecao_Impressao) asks for.</summary>
    Public Enum Enum_Tela_Selecao_Impressao
        ''' <summary>The kind of delivery of a report (printer, screen, PDF, Excel, Word ...), out of those offered.</summary>
        Impressao_Escolhida
    End Enum

End Namespace
