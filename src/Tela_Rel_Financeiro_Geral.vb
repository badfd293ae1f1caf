' Nests a private class, Controles_Rel_Financeiro_Geral, whose behaviour here comes entirely from
' its base class Componentes_Padrao_Cls.
Imports S9_Telas.Ucs_Funcoes
Imports S9_Relatorios
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Rel_Financeiro_Geral

#Region " Métodos de Controles "

    Private Class Controles_Rel_Financeiro_Geral
        Inherits Componentes_Padrao_Cls

#Region " Métodos Tela "

#End Region

    End Class

#End Region

#Region " Métodos das Telas "

#End Region

End Class
