Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes.Convertes

''' <summary>
''' The settings of the loyalty program, the same for every branch and user: how long the points a customer earns
''' stay valid (Validade_Pontos) and how many points make one real (Pontos_Para_Um_Real), kept as settings (Classe_Configuracoes_Filtros) under CONFIGURACAO_FIDELIDADE.
''' Pesquisar reads them and opens them for change (Tipo_de_Tela_Enum), Gravar writes them.
''' </summary>
Public Class Classe_Configuracoes_Fidelidade
    Inherits BindableBase

    Private Const Nome_Tela As String = "CONFIGURACAO_FIDELIDADE"

    Private _Dados As Classe_Configuracoes_Filtros
    Private _Tipo_de_Tela_Enum As Tipo_Tela_Enumerador = Tipo_Tela_Enumerador.Consulta

    ''' <summary>Consulta until the stored settings are read, then Alteracao.</summary>
    Public Property Tipo_de_Tela_Enum As Tipo_Tela_Enumerador
        Get
            Return _Tipo_de_Tela_Enum
        End Get
        Private Set(value As Tipo_Tela_Enumerador)
            SetProperty(_Tipo_de_Tela_Enum, value)
        End Set
    End Property

    ''' <summary>How long the points earned stay valid (0: not informed).</summary>
    Public Property Validade_Pontos As Decimal
        Get
            Return Ler_Decimal(NameOf(Validade_Pontos))
        End Get
        Set(value As Decimal)
            Gravar_Decimal(NameOf(Validade_Pontos), value)
        End Set
    End Property

    ''' <summary>How many points make one real, for the points converted into credit and the balances' credit (0: not informed).</summary>
    Public Property Pontos_Para_Um_Real As Decimal
        Get
            Return Ler_Decimal(NameOf(Pontos_Para_Um_Real))
        End Get
        Set(value As Decimal)
            Gravar_Decimal(NameOf(Pontos_Para_Um_Real), value)
        End Set
    End Property

    Private Function Ler_Decimal(Campo As String) As Decimal
        If _Dados Is Nothing Then Return 0D
        Dim Valor As Decimal
        If Decimal.TryParse(CStr(If(_Dados.Valor_Campo(Campo, ""), "")), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, Valor) Then Return Valor
        Return 0D
    End Function

    Private Sub Gravar_Decimal(Campo As String, value As Decimal)
        If _Dados Is Nothing Then Pesquisar("")
        _Dados.Valor_Campo(Campo) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        Envia_Propriedade_Alterada(Campo)
    End Sub

    ''' <summary>Reads the stored settings (Campos: only these fields, comma separated; empty: all).</summary>
    Public Sub Pesquisar(Campos As String)
        _Dados = New Classe_Configuracoes_Filtros(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, Nome_Tela, If(Campos, ""), True)
        Envia_Propriedade_Alterada(NameOf(Validade_Pontos))
        Envia_Propriedade_Alterada(NameOf(Pontos_Para_Um_Real))
        Tipo_de_Tela_Enum = Tipo_Tela_Enumerador.Alteracao
    End Sub

    ''' <summary>Writes the settings; the validity of the points must be informed.</summary>
    Public Sub Gravar()
        If Validade_Pontos <= 0 Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Tempo de validade dos pontos", "Informe o tempo de validade dos pontos.")
        End If
        _Dados.Gravar_Lista_Sync()
    End Sub

End Class
