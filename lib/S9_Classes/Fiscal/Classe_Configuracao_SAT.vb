Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The SAT device of the current branch (table Configuracao_SAT): its maker (among the makers of SAT equipment), serial
''' number and activation code, written by the SAT settings screen; Obter_Dados_SAT asks the device its own data.
''' </summary>
Public Class Classe_Configuracao_SAT
    Inherits JaltaRio_Classe_Dados.BindableBase

    ''' <summary>The name of what is configured, for titles and messages.</summary>
    Public ReadOnly Property StrEntidade As String = "Configuração S@T"

    ''' <summary>The makers of SAT equipment offered.</summary>
    Public ReadOnly Property StrListaFornec As New List(Of String) From {"Bematech", "Control iD", "Dimep", "Elgin", "Epson", "Gertec", "Kryptus", "Nitere", "Sweda", "Tanca", "Urano"}

    ''' <summary>The device's data being edited.</summary>
    Public Property SatProviders As New Dados_Equipamento

    ''' <summary>The maker, activation code and serial number of a SAT device.</summary>
    Public Class Dados_Equipamento
        Inherits JaltaRio_Classe_Dados.BindableBase

        Private _StrFabricante As String = ""
        Private _StrCodAtivacao As String = ""
        Private _StrSerie As String = ""

        Public Property StrFabricante As String
            Get
                Return _StrFabricante
            End Get
            Set(value As String)
                SetProperty(_StrFabricante, If(value, ""))
            End Set
        End Property

        Public Property StrCodAtivacao As String
            Get
                Return _StrCodAtivacao
            End Get
            Set(value As String)
                SetProperty(_StrCodAtivacao, If(value, ""))
            End Set
        End Property

        Public Property StrSerie As String
            Get
                Return _StrSerie
            End Get
            Set(value As String)
                SetProperty(_StrSerie, If(value, ""))
            End Set
        End Property
    End Class

    ''' <summary>The device's answer to the query of its data: the message code (12004 when it could not answer) and text.</summary>
    Public Class Dados_SAT
        Public Property CodigoMensagem As Integer
        Public Property Mensagem As String = ""
        Public Property SatProviders As New Dados_Equipamento
    End Class

    Private Shared Function Ordem_Filial() As Integer
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Return If(Filial Is Nothing, 0, CInt(Filial.Ordem))
    End Function

    ''' <summary>Reads the branch's SAT settings into SatProviders; the makers' list is the combo's source.</summary>
    Public Function Carregar_Config_SAT(Combo As Object) As Task
        Return Task.Run(Sub()
                            Dim Filial As Integer = Ordem_Filial()
                            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                Dim Linha = Contexto.Set(Of Configuracao_SAT)().FirstOrDefault(Function(C) C.Ordem_Filial = Filial)
                                If Linha IsNot Nothing Then
                                    SatProviders.StrFabricante = Linha.Fabricante
                                    SatProviders.StrCodAtivacao = Linha.Codigo_Ativacao
                                    SatProviders.StrSerie = Linha.Serie
                                End If
                            End Using
                        End Sub)
    End Function

    ''' <summary>What is missing for the settings to be written (the maker, among those offered, and the activation code); "" when nothing.</summary>
    Public Function Validar_Dados() As String
        If String.IsNullOrWhiteSpace(SatProviders.StrFabricante) Then Return "Informe o fabricante do SAT."
        If Not StrListaFornec.Contains(SatProviders.StrFabricante) Then Return "O fabricante '" & SatProviders.StrFabricante & "' não está entre os fabricantes de SAT oferecidos."
        If String.IsNullOrWhiteSpace(SatProviders.StrCodAtivacao) Then Return "Informe o código de ativação do SAT."
        Return ""
    End Function

    ''' <summary>Writes the branch's SAT settings (maker and activation code required); True when written.</summary>
    Public Function Gravar() As Task(Of Boolean)
        Return Task.Run(Function()
                            If String.IsNullOrWhiteSpace(SatProviders.StrFabricante) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Fabricante", "Informe o fabricante do SAT.")
                            If String.IsNullOrWhiteSpace(SatProviders.StrCodAtivacao) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código de Ativação", "Informe o código de ativação do SAT.")
                            Dim Filial As Integer = Ordem_Filial()
                            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                Dim Linha = Contexto.Set(Of Configuracao_SAT)().FirstOrDefault(Function(C) C.Ordem_Filial = Filial)
                                If Linha Is Nothing Then
                                    Linha = New Configuracao_SAT With {.Ordem_Filial = Filial}
                                    Contexto.Set(Of Configuracao_SAT)().Add(Linha)
                                End If
                                Linha.Fabricante = SatProviders.StrFabricante
                                Linha.Codigo_Ativacao = SatProviders.StrCodAtivacao
                                Linha.Serie = SatProviders.StrSerie
                                Contexto.SaveChanges()
                            End Using
                            Return True
                        End Function)
    End Function

    ''' <summary>Asks the device its data ("session|code|message|...|serial|...|maker" of the status query).</summary>
    Public Function Obter_Dados_SAT() As Task(Of Dados_SAT)
        Return Task.Run(Function()
                            Dim Partes = New Dispositivo_SAT().Consultar_Status_Operacional(SatProviders.StrCodAtivacao).Split("|"c)
                            Dim Dados As New Dados_SAT With {.CodigoMensagem = If(Partes.Length > 1, CInt(Val(Partes(1))), 0), .Mensagem = If(Partes.Length > 2, Partes(2), "")}
                            Dados.SatProviders.StrSerie = If(Partes.Length > 5, Partes(5), "")
                            Dados.SatProviders.StrFabricante = SatProviders.StrFabricante
                            Dados.SatProviders.StrCodAtivacao = SatProviders.StrCodAtivacao
                            Return Dados
                        End Function)
    End Function

End Class
