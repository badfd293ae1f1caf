' Nests a private class, Controles_Rel_Resumo_Contas_Pagar_Receber, which declares no members and
' so behaves exactly like its base class Componentes_Padrao_Cls.
Imports System.Windows.Controls.Primitives
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes

Partial Public Class Tela_Rel_Resumo_Contas_Pagar_Receber

#Region " Métodos de Controles "

    Private Class Controles_Rel_Resumo_Contas_Pagar_Receber
        Inherits Componentes_Padrao_Cls

#Region " Métodos Tela "

#End Region

    End Class

#End Region

#Region " Métodos "


#End Region

#Region " Métodos das Telas "

#End Region

End Class
