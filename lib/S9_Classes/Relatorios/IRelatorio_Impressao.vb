''' <summary>
''' A report controller that the print routine of its screen (S9_Impressao.Modulo_Impressao) drives: Pesquisar reads
''' the report's rows, Abrir_Relatorio delivers them as Tipo says (Impresso: straight to the printer; else the preview,
''' from which they are printed or saved by a printer of files).
''' </summary>
Public Interface IRelatorio_Impressao
    Function Pesquisar() As Task
    Sub Abrir_Relatorio(Tipo As Relatorios.Enum_Tipo_Impressao)
End Interface
