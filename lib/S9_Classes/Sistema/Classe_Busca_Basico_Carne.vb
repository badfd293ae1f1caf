Imports System.Linq.Expressions
Imports S9_Classe_Dados

''' <summary>The search of the carnê layouts: the print layouts of the kind Carne_PIMACO, listed by name.</summary>
Public Class Classe_Busca_Basico_Carne

    Public Overridable ReadOnly Property Titulo As String = "Layouts de Carnês - Busca"

    Public Overridable ReadOnly Property Filtro As Expression(Of Func(Of Layout_Impressao, Boolean))
        Get
            Dim Tipo As String = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Carne_PIMACO)
            Return Function(F) F.Tipo_Layout = Tipo
        End Get
    End Property

    Public Overridable ReadOnly Property Campos As String() = {"Nome", "Ordem", "Formato_Layout"}

    Public Overridable ReadOnly Property Colunas_Visiveis As String() = {"Nome"}

End Class
