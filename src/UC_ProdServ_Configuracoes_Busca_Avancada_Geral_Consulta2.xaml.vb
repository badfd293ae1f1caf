Imports S9_Telas.Auxiliares
Imports JaltaRioControls

''' <summary>
''' No code-behind here: this panel's controls are declared only in XAML.
''' </summary>
Public Class UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2

End Class
