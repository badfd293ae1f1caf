''' <summary>
''' Os recursos de uma tela (S9WindowsResources.Propriedades_Extras), cada um lido do dicionário da tela
''' pela chave que tem o nome da propriedade.
''' </summary>
Public Class Propriedades_Extras

    Private ReadOnly _Dicionario As ResourceDictionary

    Public Sub New(Dicionario As ResourceDictionary)
        _Dicionario = Dicionario
    End Sub

    Private Function Item(Chave As String) As Object
        If _Dicionario Is Nothing OrElse Not _Dicionario.Contains(Chave) Then Return Nothing
        Return _Dicionario(Chave)
    End Function

    Public ReadOnly Property Font_Cabecalho As Style
        Get
            Return TryCast(Item(NameOf(Font_Cabecalho)), Style)
        End Get
    End Property

    Public ReadOnly Property Font_Cabecalho_Cor As Brush
        Get
            Return TryCast(Item(NameOf(Font_Cabecalho_Cor)), Brush)
        End Get
    End Property

    Public ReadOnly Property Font_Corpo As Style
        Get
            Return TryCast(Item(NameOf(Font_Corpo)), Style)
        End Get
    End Property

    Public ReadOnly Property Font_Ajuda As Style
        Get
            Return TryCast(Item(NameOf(Font_Ajuda)), Style)
        End Get
    End Property

    Public ReadOnly Property Font_Busca As Style
        Get
            Return TryCast(Item(NameOf(Font_Busca)), Style)
        End Get
    End Property

    Public ReadOnly Property Font_Nome_Pequeno As Style
        Get
            Return TryCast(Item(NameOf(Font_Nome_Pequeno)), Style)
        End Get
    End Property

    Public ReadOnly Property Font_Label_Altura_Acoplavel As Double
        Get
            Dim Valor = Item(NameOf(Font_Label_Altura_Acoplavel))
            Return If(TypeOf Valor Is Double, CDbl(Valor), 12.0)
        End Get
    End Property

    Public ReadOnly Property Estilo_Borda_Separacao_Fundo As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Borda_Separacao_Fundo)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_Botao_Apagar_Acoplavel As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Botao_Apagar_Acoplavel)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_Botao_Busca_Acoplavel As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Botao_Busca_Acoplavel)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_Botao_Busca_Datagrid As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Botao_Busca_Datagrid)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_Botao_Gravar_Acoplavel As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Botao_Gravar_Acoplavel)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_Botao_Limpar_Acoplavel As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Botao_Limpar_Acoplavel)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_Celula_Linha_Par As Style
        Get
            Return TryCast(Item(NameOf(Estilo_Celula_Linha_Par)), Style)
        End Get
    End Property

    Public ReadOnly Property Estilo_ToggleButton_Busca_CabBusca As Style
        Get
            Return TryCast(Item(NameOf(Estilo_ToggleButton_Busca_CabBusca)), Style)
        End Get
    End Property

    Public ReadOnly Property Menu_Busca As ContextMenu
        Get
            Return TryCast(Item(NameOf(Menu_Busca)), ContextMenu)
        End Get
    End Property

End Class
