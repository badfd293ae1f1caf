Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the NF-e import of the purchase screen, kept per branch under the name of the
''' import screen (Classe_Configuracoes_Filtros).
''' </summary>
Public Class Classe_Configuracoes_Importacao_XML
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID,
                   If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)), 0, "IMPORTAR_XML_ENTRADA", "", True)
    End Sub

    ''' <summary>
    ''' How the ICMS of the XML's items is taken (code of Enumerador.Movimento.Importar_XML_ICMS);
    ''' Nao_Importar_Impostos_ICMS_do_XML leaves the items' ICMS to the products' tax classes; Importar_Impostos_ICMS_do_XML
    ''' gives them the XML's CST, base, rate and value.
    ''' </summary>
    Public Property CONSIDERAR_ICMS As Object
        Get
            Return Valor_Campo_Tipado("CONSIDERAR_ICMS", CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Importar_XML_ICMS.Nao_Importar_Impostos_ICMS_do_XML)))
        End Get
        Set(value As Object)
            Valor_Campo("CONSIDERAR_ICMS") = value
        End Set
    End Property

    ''' <summary>The ways the ICMS of the XML may be taken, for the settings screen.</summary>
    Public ReadOnly Property Lista_Considerar_ICMS As JaltaRio_Funcoes.Lista_Combo
        Get
            Return JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Enumerador.Movimento.Importar_XML_ICMS)(GetType(Enumerador.Movimento.Importar_XML_ICMS))
        End Get
    End Property

    ''' <summary>Writes the settings; with Recarregar they are read again from the database.</summary>
    Public Sub Salvar_Configuracoes(Recarregar As Boolean)
        Gravar_Lista_Sync()
        If Recarregar Then Carregar_Campos()
    End Sub

End Class
