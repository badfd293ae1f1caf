Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The licence data of the installation (table Geral, one row with Ordem 1): company, serial number, release codes,
''' edition, modules, expiry and user limit. The serial and release-code screens edit it; the start reads from it
''' whether the program may run and which edition switches are on.
''' </summary>
Public Class Classe_Geral
    Inherits S9Classe_Dados(Of Geral)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the licence row; on the first run there is none yet and a new one is started.</summary>
    Public Sub Acha_Ordem1()
        If Not Acha1(1) Then
            Nova_Linha()
            Linha.Ordem = 1
        End If
    End Sub

    ''' <summary>
    ''' Saves the licence row after checking it. Codigo_Liberacao: the release code(s) are being informed (else the
    ''' serial number and company); Fiscal / Retaguarda: which release code is checked (the fiscal module's or the
    ''' back office's). A refused field raises Tela_Informar_Serie_Incorreta_Exception or
    ''' Tela_Informar_Codigo_Liberacao_Incorreta_Exception and nothing is saved.
    ''' </summary>
    Public Overloads Sub Gravar_Linha(Codigo_Liberacao As Boolean, Fiscal As Boolean, Retaguarda As Boolean)
        If Codigo_Liberacao Then
            If Retaguarda Then Validar_Codigo_Liberacao(Linha.Codigo_Liberacao, "Código de Liberação")
            If Fiscal Then Validar_Codigo_Liberacao(Linha.Codigo_Liberacao_Fiscal, "Código de Liberação Fiscal")
        Else
            Validar_Numero_Serie()
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>After a new serial number is saved, the release codes of the old one no longer hold.</summary>
    Public Sub Trocar_Numero_Serie()
        Linha.Codigo_Liberacao = ""
        Linha.Codigo_Liberacao_Fiscal = ""
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Whether the serial number is confirmed for the company.</summary>
    Public ReadOnly Property Numero_Serie_Valido As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Linha.Numero_Serie_Completo) AndAlso
                   Servidor_Licencas.Confirmar(Linha.Numero_Serie_Completo, Linha.Cod_Empresa, Linha.Numero_Serie_Completo)
        End Get
    End Property

    ''' <summary>Whether the release code of the serial number (the fiscal one when running the fiscal module) is confirmed.</summary>
    Public Function Codigo_Liberacao_Valido(Fiscal As Boolean) As Boolean
        If Linha Is Nothing Then Return False
        Dim Codigo = If(Fiscal, Linha.Codigo_Liberacao_Fiscal, Linha.Codigo_Liberacao)
        Return Not String.IsNullOrWhiteSpace(Codigo) AndAlso Servidor_Licencas.Confirmar(Linha.Numero_Serie_Completo, Linha.Cod_Empresa, Codigo)
    End Function

    ''' <summary>Days until the Corporate licence expires; Nothing when it has no expiry.</summary>
    Public Function Dias_Para_Expirar() As Integer?
        If Linha Is Nothing OrElse Not Linha.Data_Validade_Corporate.HasValue Then Return Nothing
        Return CInt((Linha.Data_Validade_Corporate.Value.Date - Date.Today).TotalDays)
    End Function

    ''' <summary>The users a confirmed licence's data allow at once (Geral.Usuarios); none for an unconfirmed one.</summary>
    Public Function Usuarios_Licenciados(Fiscal As Boolean) As Integer
        Return If(Numero_Serie_Valido AndAlso Codigo_Liberacao_Valido(Fiscal), Linha.Usuarios, 0)
    End Function

    ''' <summary>
    ''' Puts the edition of a confirmed licence into the environment (Seguranca, Sistema); an unconfirmed or expired
    ''' one turns every edition switch off.
    ''' </summary>
    Public Sub Aplicar_Edicao(Fiscal As Boolean)
        Dim Liberada = Numero_Serie_Valido AndAlso Codigo_Liberacao_Valido(Fiscal)
        Dim Dias = Dias_Para_Expirar()
        Dim Corporate_Valido = Liberada AndAlso Not (Dias.HasValue AndAlso Dias.Value < 0)
        Ambiente.Seguranca.Habilita_Corporate = Corporate_Valido AndAlso (Linha.Corporate OrElse Linha.Corporate_Plus)
        Ambiente.Seguranca.Habilita_Corporate_Plus = Corporate_Valido AndAlso Linha.Corporate_Plus
        Ambiente.Sistema.Instancia.Versao_ACP_Rodando = If(Ambiente.Seguranca.Habilita_Corporate, Ambiente.Versao_Shop.Corporate, Ambiente.Versao_Shop.Padrao)
        Ambiente.Sistema.Instancia.Data_Validade_Corporate = If(Liberada, Linha.Data_Validade_Corporate, Nothing)
        Ambiente.Sistema.Nome_Empresa = If(Linha.Nome_Empresa, "")
    End Sub

    Private Sub Validar_Numero_Serie()
        If String.IsNullOrWhiteSpace(Linha.Numero_Serie_Completo) Then
            Throw New Tela_Informar_Serie_Incorreta_Exception("Série 1", "Informe o número de série.")
        End If
        If String.IsNullOrWhiteSpace(Linha.Nome_Empresa) Then
            Throw New Tela_Informar_Serie_Incorreta_Exception("Nome da Empresa", "Informe o nome da empresa.")
        End If
        If Not Numero_Serie_Valido Then
            Throw New Tela_Informar_Serie_Incorreta_Exception("Número de Série", "Número de série inválido.")
        End If
    End Sub

    Private Sub Validar_Codigo_Liberacao(Codigo As String, Campo As String)
        If String.IsNullOrWhiteSpace(Codigo) Then
            Throw New Tela_Informar_Codigo_Liberacao_Incorreta_Exception(Campo, "Informe o " & Campo.ToLower() & ".")
        End If
        If Not Servidor_Licencas.Confirmar(Linha.Numero_Serie_Completo, Linha.Cod_Empresa, Codigo) Then
            Throw New Tela_Informar_Codigo_Liberacao_Incorreta_Exception(Campo, Campo & " inválido.")
        End If
    End Sub

End Class
