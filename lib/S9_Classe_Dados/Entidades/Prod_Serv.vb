Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv.
''' </summary>
Public Class Prod_Serv
    Inherits Prod_Serv_Busca
    Implements IProd_Serv

    Private _Apelido As String
    Public Property Apelido As String
        Get
            Return _Apelido
        End Get
        Set(value As String)
            SetProperty(_Apelido, value)
        End Set
    End Property

    Private _Ordem_Classe As Integer
    Public Property Ordem_Classe As Integer
        Get
            Return _Ordem_Classe
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe, value)
        End Set
    End Property

    Private _Ordem_Subclasse As Integer
    Public Property Ordem_Subclasse As Integer
        Get
            Return _Ordem_Subclasse
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Subclasse, value)
        End Set
    End Property

    Private _Ordem_Grupo As Integer
    Public Property Ordem_Grupo As Integer
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
        End Set
    End Property

    Private _Ordem_Familia As Integer
    Public Property Ordem_Familia As Integer
        Get
            Return _Ordem_Familia
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Familia, value)
        End Set
    End Property

    Private _Ordem_Fabricante As Integer
    Public Property Ordem_Fabricante As Integer
        Get
            Return _Ordem_Fabricante
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fabricante, value)
        End Set
    End Property

    Private _Ordem_NCM As Integer
    Public Property Ordem_NCM As Integer
        Get
            Return _Ordem_NCM
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_NCM, value)
        End Set
    End Property

    Private _Ordem_Classe_Imposto_Saida As Integer
    Public Property Ordem_Classe_Imposto_Saida As Integer
        Get
            Return _Ordem_Classe_Imposto_Saida
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe_Imposto_Saida, value)
        End Set
    End Property

    Private _Ordem_Classe_Imposto_Entrada As Integer
    Public Property Ordem_Classe_Imposto_Entrada As Integer
        Get
            Return _Ordem_Classe_Imposto_Entrada
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe_Imposto_Entrada, value)
        End Set
    End Property

    Private _Ordem_Pesquisa1 As Integer
    Public Property Ordem_Pesquisa1 As Integer
        Get
            Return _Ordem_Pesquisa1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa1, value)
        End Set
    End Property

    Private _Ordem_Pesquisa2 As Integer
    Public Property Ordem_Pesquisa2 As Integer
        Get
            Return _Ordem_Pesquisa2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa2, value)
        End Set
    End Property

    Private _Ordem_Pesquisa3 As Integer
    Public Property Ordem_Pesquisa3 As Integer
        Get
            Return _Ordem_Pesquisa3
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa3, value)
        End Set
    End Property

    Private _Perc_Lucro As Decimal
    Public Property Perc_Lucro As Decimal
        Get
            Return _Perc_Lucro
        End Get
        Set(value As Decimal)
            SetProperty(_Perc_Lucro, value)
        End Set
    End Property

    Private _Bloqueado_Movimento As Boolean
    Public Property Bloqueado_Movimento As Boolean
        Get
            Return _Bloqueado_Movimento
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado_Movimento, value)
        End Set
    End Property

    Private _Controla_Estoque As Decimal
    Public Property Controla_Estoque As Decimal
        Get
            Return _Controla_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Controla_Estoque, value)
        End Set
    End Property

    Private _Nova As String
    Public Property Nova As String
        Get
            Return _Nova
        End Get
        Set(value As String)
            SetProperty(_Nova, value)
        End Set
    End Property

    Private _Observacao As String
    Public Property Observacao As String
        Get
            Return _Observacao
        End Get
        Set(value As String)
            SetProperty(_Observacao, value)
        End Set
    End Property

    Private _Ordem_Moeda As Integer
    Public Property Ordem_Moeda As Integer
        Get
            Return _Ordem_Moeda
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Moeda, value)
        End Set
    End Property

    Private _Preco_Fracionado_Casas_Decimais As Decimal
    Public Property Preco_Fracionado_Casas_Decimais As Decimal
        Get
            Return _Preco_Fracionado_Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Fracionado_Casas_Decimais, value)
        End Set
    End Property

    Private _Qtde_Fracionada_Casas_Decimais As Decimal
    Public Property Qtde_Fracionada_Casas_Decimais As Decimal
        Get
            Return _Qtde_Fracionada_Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Fracionada_Casas_Decimais, value)
        End Set
    End Property

    Private _Vendido_Por_Peso As Boolean
    Public Property Vendido_Por_Peso As Boolean
        Get
            Return _Vendido_Por_Peso
        End Get
        Set(value As Boolean)
            SetProperty(_Vendido_Por_Peso, value)
        End Set
    End Property

    Private _Texto_Saida As String
    Public Property Texto_Saida As String
        Get
            Return _Texto_Saida
        End Get
        Set(value As String)
            SetProperty(_Texto_Saida, value)
        End Set
    End Property

    Private _Ind_Nota_Texto_Detalhado As String
    Public Property Ind_Nota_Texto_Detalhado As String
        Get
            Return _Ind_Nota_Texto_Detalhado
        End Get
        Set(value As String)
            SetProperty(_Ind_Nota_Texto_Detalhado, value)
        End Set
    End Property

    Private _Ind_Ticket_Texto_Detalhado As String
    Public Property Ind_Ticket_Texto_Detalhado As String
        Get
            Return _Ind_Ticket_Texto_Detalhado
        End Get
        Set(value As String)
            SetProperty(_Ind_Ticket_Texto_Detalhado, value)
        End Set
    End Property

    Private _Preco_Faixa_Qtde As Boolean
    Public Property Preco_Faixa_Qtde As Boolean
        Get
            Return _Preco_Faixa_Qtde
        End Get
        Set(value As Boolean)
            SetProperty(_Preco_Faixa_Qtde, value)
        End Set
    End Property

    Private _Limita_Desconto As Boolean
    Public Property Limita_Desconto As Boolean
        Get
            Return _Limita_Desconto
        End Get
        Set(value As Boolean)
            SetProperty(_Limita_Desconto, value)
        End Set
    End Property

    Private _Desconto_Maximo As Decimal
    Public Property Desconto_Maximo As Decimal
        Get
            Return _Desconto_Maximo
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo, value)
        End Set
    End Property

    Private _Desconto As Decimal
    Public Property Desconto As Decimal
        Get
            Return _Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto, value)
        End Set
    End Property

    Private _Comissao_Sobrepoe_Tipo_Calc As String
    Public Property Comissao_Sobrepoe_Tipo_Calc As String
        Get
            Return _Comissao_Sobrepoe_Tipo_Calc
        End Get
        Set(value As String)
            SetProperty(_Comissao_Sobrepoe_Tipo_Calc, value)
        End Set
    End Property

    Private _Uso_Interno As Boolean
    Public Property Uso_Interno As Boolean
        Get
            Return _Uso_Interno
        End Get
        Set(value As Boolean)
            SetProperty(_Uso_Interno, value)
        End Set
    End Property

    Private _Permite_Complemento As Boolean
    Public Property Permite_Complemento As Boolean
        Get
            Return _Permite_Complemento
        End Get
        Set(value As Boolean)
            SetProperty(_Permite_Complemento, value)
        End Set
    End Property

    Private _Ordem_Unidade_Venda As Integer
    Public Property Ordem_Unidade_Venda As Integer
        Get
            Return _Ordem_Unidade_Venda
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Unidade_Venda, value)
        End Set
    End Property

    Private _Nao_Incluir_Tabela As Boolean
    Public Property Nao_Incluir_Tabela As Boolean
        Get
            Return _Nao_Incluir_Tabela
        End Get
        Set(value As Boolean)
            SetProperty(_Nao_Incluir_Tabela, value)
        End Set
    End Property

    Private _Nao_Imprimir_Etiqueta As Boolean
    Public Property Nao_Imprimir_Etiqueta As Boolean
        Get
            Return _Nao_Imprimir_Etiqueta
        End Get
        Set(value As Boolean)
            SetProperty(_Nao_Imprimir_Etiqueta, value)
        End Set
    End Property

    Private _Ind_Produto_Composto As Boolean
    Public Property Ind_Produto_Composto As Boolean
        Get
            Return _Ind_Produto_Composto
        End Get
        Set(value As Boolean)
            SetProperty(_Ind_Produto_Composto, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    Private _Gerar_FCI_Externo As Boolean
    Public Property Gerar_FCI_Externo As Boolean
        Get
            Return _Gerar_FCI_Externo
        End Get
        Set(value As Boolean)
            SetProperty(_Gerar_FCI_Externo, value)
        End Set
    End Property

    Private _Fracionar_Permitido As Boolean
    Public Property Fracionar_Permitido As Boolean
        Get
            Return _Fracionar_Permitido
        End Get
        Set(value As Boolean)
            SetProperty(_Fracionar_Permitido, value)
        End Set
    End Property

    Private _FCI_Gerar_Calcular As Boolean
    Public Property FCI_Gerar_Calcular As Boolean
        Get
            Return _FCI_Gerar_Calcular
        End Get
        Set(value As Boolean)
            SetProperty(_FCI_Gerar_Calcular, value)
        End Set
    End Property

    Private _Codigo_Ordenacao As String
    Public Property Codigo_Ordenacao As String
        Get
            Return _Codigo_Ordenacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Ordenacao, value)
        End Set
    End Property

    Private _Bloqueado_Venda As Boolean
    Public Property Bloqueado_Venda As Boolean
        Get
            Return _Bloqueado_Venda
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado_Venda, value)
        End Set
    End Property

    Private ReadOnly Property IProd_Serv_Ordem As Integer Implements IProd_Serv.Ordem
        Get
            Return Ordem
        End Get
    End Property

    Private ReadOnly Property IProd_Serv_Nome As String Implements IProd_Serv.Nome
        Get
            Return Nome
        End Get
    End Property

    Private ReadOnly Property IProd_Serv_Tipo As String Implements IProd_Serv.Tipo
        Get
            Return Tipo
        End Get
    End Property

    Private ReadOnly Property IProd_Serv_Qtde_Fracionada_Casas_Decimais As Decimal Implements IProd_Serv.Qtde_Fracionada_Casas_Decimais
        Get
            Return Qtde_Fracionada_Casas_Decimais
        End Get
    End Property

    Private _Ordem_Mensagem_Nota As Integer
    Public Property Ordem_Mensagem_Nota As Integer
        Get
            Return _Ordem_Mensagem_Nota
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Mensagem_Nota, value)
        End Set
    End Property

    Private _Ordem_NBS As Integer
    Public Property Ordem_NBS As Integer
        Get
            Return _Ordem_NBS
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_NBS, value)
        End Set
    End Property

    Private _Origem As Integer
    Public Property Origem As Integer
        Get
            Return _Origem
        End Get
        Set(value As Integer)
            SetProperty(_Origem, value)
        End Set
    End Property

    Private _Tipo_Item As String
    Public Property Tipo_Item As String
        Get
            Return _Tipo_Item
        End Get
        Set(value As String)
            SetProperty(_Tipo_Item, value)
        End Set
    End Property

    Private _Ex_Tipi As String
    Public Property Ex_Tipi As String
        Get
            Return _Ex_Tipi
        End Get
        Set(value As String)
            SetProperty(_Ex_Tipi, value)
        End Set
    End Property

    Private _NVE As String
    Public Property NVE As String
        Get
            Return _NVE
        End Get
        Set(value As String)
            SetProperty(_NVE, value)
        End Set
    End Property

    Private _Cod_Classificacao As String
    Public Property Cod_Classificacao As String
        Get
            Return _Cod_Classificacao
        End Get
        Set(value As String)
            SetProperty(_Cod_Classificacao, value)
        End Set
    End Property

    Private _Classificacao_ABC As String
    ''' <summary>The product's class (A, B or C) in the last ABC classification of its sales (Classe_Classificacao_ABC).</summary>
    Public Property Classificacao_ABC As String
        Get
            Return _Classificacao_ABC
        End Get
        Set(value As String)
            SetProperty(_Classificacao_ABC, value)
        End Set
    End Property

    Private _Carga_Tributaria_Nacional As Decimal
    ''' <summary>The approximate federal tax burden (%) of the product, national, by its NCM or NBS code (Classe_Carga_Tributaria).</summary>
    Public Property Carga_Tributaria_Nacional As Decimal
        Get
            Return _Carga_Tributaria_Nacional
        End Get
        Set(value As Decimal)
            SetProperty(_Carga_Tributaria_Nacional, value)
        End Set
    End Property

    Private _Carga_Tributaria_Importado As Decimal
    ''' <summary>The approximate federal tax burden (%) of the product, imported.</summary>
    Public Property Carga_Tributaria_Importado As Decimal
        Get
            Return _Carga_Tributaria_Importado
        End Get
        Set(value As Decimal)
            SetProperty(_Carga_Tributaria_Importado, value)
        End Set
    End Property

    Private _Carga_Tributaria_Estadual As Decimal
    ''' <summary>The approximate state tax burden (%) of the product.</summary>
    Public Property Carga_Tributaria_Estadual As Decimal
        Get
            Return _Carga_Tributaria_Estadual
        End Get
        Set(value As Decimal)
            SetProperty(_Carga_Tributaria_Estadual, value)
        End Set
    End Property

    Private _Carga_Tributaria_Municipal As Decimal
    ''' <summary>The approximate municipal tax burden (%) of the product.</summary>
    Public Property Carga_Tributaria_Municipal As Decimal
        Get
            Return _Carga_Tributaria_Municipal
        End Get
        Set(value As Decimal)
            SetProperty(_Carga_Tributaria_Municipal, value)
        End Set
    End Property

    Private _Cod_Fornec1 As String
    Public Property Cod_Fornec1 As String
        Get
            Return _Cod_Fornec1
        End Get
        Set(value As String)
            SetProperty(_Cod_Fornec1, value)
        End Set
    End Property

    Private _Cod_Fornec2 As String
    Public Property Cod_Fornec2 As String
        Get
            Return _Cod_Fornec2
        End Get
        Set(value As String)
            SetProperty(_Cod_Fornec2, value)
        End Set
    End Property

    Private _Cod_Fornec3 As String
    Public Property Cod_Fornec3 As String
        Get
            Return _Cod_Fornec3
        End Get
        Set(value As String)
            SetProperty(_Cod_Fornec3, value)
        End Set
    End Property

    Private _Cod_Fornec4 As String
    Public Property Cod_Fornec4 As String
        Get
            Return _Cod_Fornec4
        End Get
        Set(value As String)
            SetProperty(_Cod_Fornec4, value)
        End Set
    End Property

    Private _Cod_Fornec5 As String
    Public Property Cod_Fornec5 As String
        Get
            Return _Cod_Fornec5
        End Get
        Set(value As String)
            SetProperty(_Cod_Fornec5, value)
        End Set
    End Property

    Private _Cod_Fornec6 As String
    Public Property Cod_Fornec6 As String
        Get
            Return _Cod_Fornec6
        End Get
        Set(value As String)
            SetProperty(_Cod_Fornec6, value)
        End Set
    End Property

    Private _Data_Cadastro As Date?
    Public Property Data_Cadastro As Date?
        Get
            Return _Data_Cadastro
        End Get
        Set(value As Date?)
            SetProperty(_Data_Cadastro, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Cadastro As Integer
    Public Property Ordem_Funcionario_Cadastro As Integer
        Get
            Return _Ordem_Funcionario_Cadastro
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Cadastro, value)
        End Set
    End Property

    ''' <summary>A new row with this one's fields (not its key), e.g. to register a copy of the product under another code.</summary>
    Public Function Copiar_Entidade() As Prod_Serv
        Dim Copia As New Prod_Serv
        For Each Propriedade In GetType(Prod_Serv).GetProperties()
            If Propriedade.Name = "Ordem" OrElse Not Propriedade.CanRead OrElse Not Propriedade.CanWrite OrElse Propriedade.GetIndexParameters().Length > 0 Then Continue For
            Dim Tipo = Propriedade.PropertyType
            If Tipo IsNot GetType(String) AndAlso GetType(Collections.IEnumerable).IsAssignableFrom(Tipo) Then Continue For
            Propriedade.SetValue(Copia, Propriedade.GetValue(Me))
        Next
        Return Copia
    End Function

End Class
