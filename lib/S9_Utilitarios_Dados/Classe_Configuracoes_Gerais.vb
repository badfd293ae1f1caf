Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The general settings of the system (the same for every branch and user): each setting is a
''' field kept by Classe_Configuracoes_Filtros under the screen name CONFIGURACOES_GERAIS. The
''' employees named in the settings are code fields over Funcionarios (Detalhe_Funcionario1 ...).
''' Pesquisar reads the stored values, Gravar (or Salvar_Configuracoes) writes them.
''' </summary>
Public Class Classe_Configuracoes_Gerais

    Private Const Nome_Tela As String = "CONFIGURACOES_GERAIS"

    Private _Dados As Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Funcionario1 As Detalhes_Sub_Tabela(Of Funcionarios) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Funcionario2 As Detalhes_Sub_Tabela(Of Funcionarios) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Funcionario3 As Detalhes_Sub_Tabela(Of Funcionarios) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Funcionario1_Liberacao_Nuvem As Detalhes_Sub_Tabela(Of Funcionarios) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Funcionario2_Liberacao_Nuvem As Detalhes_Sub_Tabela(Of Funcionarios) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Funcionario3_Liberacao_Nuvem As Detalhes_Sub_Tabela(Of Funcionarios) = Novo_Detalhe()

    Public Sub New()
        Pesquisar("")
    End Sub

    Private Shared Function Novo_Detalhe() As Detalhes_Sub_Tabela(Of Funcionarios)
        Return New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem", 0, Function(F) F.Ordem > 0)
    End Function

    Private Function Detalhes() As Dictionary(Of String, Detalhes_Sub_Tabela(Of Funcionarios))
        Return New Dictionary(Of String, Detalhes_Sub_Tabela(Of Funcionarios)) From {
            {"FUNCIONARIO1", Detalhe_Funcionario1}, {"FUNCIONARIO2", Detalhe_Funcionario2}, {"FUNCIONARIO3", Detalhe_Funcionario3},
            {"FUNCIONARIO1_LIBERACAO_NUVEM", Detalhe_Funcionario1_Liberacao_Nuvem},
            {"FUNCIONARIO2_LIBERACAO_NUVEM", Detalhe_Funcionario2_Liberacao_Nuvem},
            {"FUNCIONARIO3_LIBERACAO_NUVEM", Detalhe_Funcionario3_Liberacao_Nuvem}}
    End Function

    ''' <summary>
    ''' Reads the stored settings (Campos: only these fields, comma separated; empty: all).
    ''' </summary>
    Public Sub Pesquisar(Campos As String)
        _Dados = New Classe_Configuracoes_Filtros(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, Nome_Tela, If(Campos, ""), True)
        For Each D In Detalhes()
            Dim Ordem = _Dados.Valor_Campo(D.Key, Nothing)
            If Ordem Is Nothing Then
                D.Value.Inicializar()
            Else
                D.Value.Valor_Salvar = CInt(Ordem)
            End If
        Next
    End Sub

    ''' <summary>The first stored setting (Ordem 0: nothing is stored yet).</summary>
    Public ReadOnly Property Linha As Configuracoes_Filtros
        Get
            Dim Primeira = _Dados.Lista.Cast(Of Configuracoes_Filtros)().FirstOrDefault()
            Return If(Primeira, New Configuracoes_Filtros)
        End Get
    End Property

    ''' <summary>Writes every setting; a minimum version or a maximum price table ticked needs its value.</summary>
    Public Sub Gravar()
        If VERSAO_MINIMA AndAlso String.IsNullOrWhiteSpace(VERSAO) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Versão")
        If TABELA_PRECO_MAXIMO AndAlso ORDEM_TABELA_PRECO_MAXIMO = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Tabela de Preços")
        For Each D In Detalhes()
            _Dados.Valor_Campo(D.Key) = If(D.Value.Valor_Salvar Is Nothing, Nothing, CStr(D.Value.Valor_Salvar))
        Next
        _Dados.Gravar_Lista_Sync()
    End Sub

    ''' <summary>Writes every setting; Aguardar is kept for the callers (the writing is always done at once).</summary>
    Public Sub Salvar_Configuracoes(Optional Aguardar As Boolean = True)
        Gravar()
    End Sub

    Private Function Logico(Campo As String) As Boolean
        Dim Valor = _Dados.Valor_Campo(Campo, Nothing)
        Return Valor IsNot Nothing AndAlso (CStr(Valor) = "1" OrElse CStr(Valor).Equals("True", StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function Texto(Campo As String) As String
        Return CStr(If(_Dados.Valor_Campo(Campo, ""), ""))
    End Function

    Public Property CAMINHO_GERENCIADOR_TEF As String
        Get
            Return Texto("CAMINHO_GERENCIADOR_TEF")
        End Get
        Set(value As String)
            _Dados.Valor_Campo("CAMINHO_GERENCIADOR_TEF") = value
        End Set
    End Property

    Public Property COMPUTADOR_RESPONSAVEL_ATUALIZACAO_AUTOMATICA As String
        Get
            Return Texto("COMPUTADOR_RESPONSAVEL_ATUALIZACAO_AUTOMATICA")
        End Get
        Set(value As String)
            _Dados.Valor_Campo("COMPUTADOR_RESPONSAVEL_ATUALIZACAO_AUTOMATICA") = value
        End Set
    End Property

    Public Property ATUALIZOU_NOVA_CARGA_TRIBUTARIA_2 As Boolean
        Get
            Return Logico("ATUALIZOU_NOVA_CARGA_TRIBUTARIA_2")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("ATUALIZOU_NOVA_CARGA_TRIBUTARIA_2") = If(value, "1", "0")
        End Set
    End Property

    Public Property ATUALIZOU_CARGA_TRIBUTARIA_APOS_CONVERTER As Boolean
        Get
            Return Logico("ATUALIZOU_CARGA_TRIBUTARIA_APOS_CONVERTER")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("ATUALIZOU_CARGA_TRIBUTARIA_APOS_CONVERTER") = If(value, "1", "0")
        End Set
    End Property

    Public Property MOSTRAR_SENHA As Boolean
        Get
            Return Logico("MOSTRAR_SENHA")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("MOSTRAR_SENHA") = If(value, "1", "0")
        End Set
    End Property

    Public Property SEM_MENSAGENS As Boolean
        Get
            Return Logico("SEM_MENSAGENS")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("SEM_MENSAGENS") = If(value, "1", "0")
        End Set
    End Property

    Public Property CORPORATE_LIBERACAO_NUVEM As Boolean
        Get
            Return Logico("CORPORATE_LIBERACAO_NUVEM")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("CORPORATE_LIBERACAO_NUVEM") = If(value, "1", "0")
        End Set
    End Property

    Public Property CORPORATE As Boolean
        Get
            Return Logico("CORPORATE")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("CORPORATE") = If(value, "1", "0")
        End Set
    End Property

    Public Property TABELA_PRECO_MAXIMO As Boolean
        Get
            Return Logico("TABELA_PRECO_MAXIMO")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("TABELA_PRECO_MAXIMO") = If(value, "1", "0")
        End Set
    End Property

    Public Property VERSAO_MINIMA As Boolean
        Get
            Return Logico("VERSAO_MINIMA")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("VERSAO_MINIMA") = If(value, "1", "0")
        End Set
    End Property

    Public Property ORDEM_TABELA_PRECO_MAXIMO As Integer
        Get
            Return CInt(Val(Texto("ORDEM_TABELA_PRECO_MAXIMO")))
        End Get
        Set(value As Integer)
            _Dados.Valor_Campo("ORDEM_TABELA_PRECO_MAXIMO") = value
        End Set
    End Property

    Public Property VERSAO As String
        Get
            Return Texto("VERSAO")
        End Get
        Set(value As String)
            _Dados.Valor_Campo("VERSAO") = value
        End Set
    End Property

    Public Property VALIDACAO_HORARIO_ECF As Boolean
        Get
            Return Logico("VALIDACAO_HORARIO_ECF")
        End Get
        Set(value As Boolean)
            _Dados.Valor_Campo("VALIDACAO_HORARIO_ECF") = If(value, "1", "0")
        End Set
    End Property

End Class
