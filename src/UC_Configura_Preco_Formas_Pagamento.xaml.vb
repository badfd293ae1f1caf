' User control whose code only holds a settable Tela_Configura_Preco reference.
Imports System.Windows.Controls

Public Class UC_Configura_Preco_Formas_Pagamento

    ''' <summary>
    ''' Auto-property; it stays Nothing until a caller assigns it.
    ''' </summary>
    Property Tela_Pai As Tela_Configura_Preco

End Class
