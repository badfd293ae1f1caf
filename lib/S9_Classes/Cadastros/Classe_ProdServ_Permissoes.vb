''' <summary>
''' What the employee may do in the product register (screen Tela_ProdServ): the tabs it sees (ABA_*),
''' seeing stock, changing suppliers and changing a product's code.
''' </summary>
Public Class Classe_ProdServ_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_ProdServ", Ordem_Funcionario)
    End Sub

    Public ReadOnly Property ABA_ADICIONAIS As Boolean
        Get
            Return Valor_Boolean("ABA_ADICIONAIS")
        End Get
    End Property

    Public ReadOnly Property ABA_CALC_PRECO As Boolean
        Get
            Return Valor_Boolean("ABA_CALC_PRECO")
        End Get
    End Property

    Public ReadOnly Property ABA_ESTOQUE As Boolean
        Get
            Return Valor_Boolean("ABA_ESTOQUE")
        End Get
    End Property

    Public ReadOnly Property ABA_FAIXA_QTDE As Boolean
        Get
            Return Valor_Boolean("ABA_FAIXA_QTDE")
        End Get
    End Property

    Public ReadOnly Property ABA_FORNECEDORES As Boolean
        Get
            Return Valor_Boolean("ABA_FORNECEDORES")
        End Get
    End Property

    Public ReadOnly Property ABA_FOTOS As Boolean
        Get
            Return Valor_Boolean("ABA_FOTOS")
        End Get
    End Property

    Public ReadOnly Property ABA_FRACIONAMENTO As Boolean
        Get
            Return Valor_Boolean("ABA_FRACIONAMENTO")
        End Get
    End Property

    Public ReadOnly Property ABA_IMPOSTOS As Boolean
        Get
            Return Valor_Boolean("ABA_IMPOSTOS")
        End Get
    End Property

    Public ReadOnly Property ABA_INDUSTRIA As Boolean
        Get
            Return Valor_Boolean("ABA_INDUSTRIA")
        End Get
    End Property

    Public ReadOnly Property ABA_INFO_FISCAIS As Boolean
        Get
            Return Valor_Boolean("ABA_INFO_FISCAIS")
        End Get
    End Property

    Public ReadOnly Property ABA_LOCALIZACAO As Boolean
        Get
            Return Valor_Boolean("ABA_LOCALIZACAO")
        End Get
    End Property

    Public ReadOnly Property ABA_PRECOS As Boolean
        Get
            Return Valor_Boolean("ABA_PRECOS")
        End Get
    End Property

    Public ReadOnly Property ABA_PROMOCIONAL As Boolean
        Get
            Return Valor_Boolean("ABA_PROMOCIONAL")
        End Get
    End Property

    Public ReadOnly Property ABA_SIMILARES As Boolean
        Get
            Return Valor_Boolean("ABA_SIMILARES")
        End Get
    End Property

    Public ReadOnly Property ABA_WEB As Boolean
        Get
            Return Valor_Boolean("ABA_WEB")
        End Get
    End Property

    Public ReadOnly Property PODE_VER_ESTOQUE_DE_PRODUTO As Boolean
        Get
            Return Valor_Boolean("PODE_VER_ESTOQUE_DE_PRODUTO")
        End Get
    End Property

    Public ReadOnly Property PODE_ALTERAR_FORNECEDORES As Boolean
        Get
            Return Valor_Boolean("PODE_ALTERAR_FORNECEDORES")
        End Get
    End Property

    Public ReadOnly Property PODE_ALTERAR_CODIGO_DE_PRODUTO As Boolean
        Get
            Return Valor_Boolean("PODE_ALTERAR_CODIGO_DE_PRODUTO")
        End Get
    End Property

End Class
