Imports System.Windows

''' <summary>
''' The styles of a module screen's main controls, each the application resource of the same name.
''' </summary>
Public Class Estilos_Controle_Principal

    Public ReadOnly Property Grid_Principal As Style
        Get
            Return Estilo("Grid_Principal")
        End Get
    End Property

    Public ReadOnly Property UC_Busca_Filtro As Style
        Get
            Return Estilo("UC_Busca_Filtro")
        End Get
    End Property

    Public ReadOnly Property Grid_Tela_Ficha_Pesquisar As Style
        Get
            Return Estilo("Grid_Tela_Ficha_Pesquisar")
        End Get
    End Property

    Public ReadOnly Property Menu_Item As Style
        Get
            Return Estilo("Menu_Item")
        End Get
    End Property

    Public ReadOnly Property Menu_Contexto As Style
        Get
            Return Estilo("Menu_Contexto")
        End Get
    End Property

    Public ReadOnly Property Caixa_Texto As Style
        Get
            Return Estilo("Caixa_Texto")
        End Get
    End Property

    Public ReadOnly Property Caixa_Texto_Nome As Style
        Get
            Return Estilo("Caixa_Texto_Nome")
        End Get
    End Property

    Public ReadOnly Property Combo_Box_Padrao As Style
        Get
            Return Estilo("Combo_Box_Padrao")
        End Get
    End Property

    Public ReadOnly Property Botao_Utilitario As Style
        Get
            Return Estilo("Botao_Utilitario")
        End Get
    End Property

    Private Shared Function Estilo(Nome As String) As Style
        If Application.Current Is Nothing Then Return Nothing
        Return TryCast(Application.Current.TryFindResource(Nome), Style)
    End Function

End Class
