Imports System.Linq.Expressions
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The printers of this computer (table Configuracao_Impressoras, one row per computer name and network address):
''' the printer of each kind of printing (Impressoes), chosen among the printers installed.
''' </summary>
Public Class Classe_Configuracao_Impressoras
    Inherits S9Classe_Dados(Of Configuracao_Impressoras)

    ''' <summary>The kinds of printing that can have a printer of their own.</summary>
    Public Enum Impressoes
        Padrao
        Ticket
        Ticket_Copia
        TEF
    End Enum

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The names of the printers installed in this computer.</summary>
    Public ReadOnly Property Lista_Impressoras As List(Of String)
        Get
            Return Impressoras_Instaladas()
        End Get
    End Property

    ''' <summary>The names of the printers installed in this computer (the printer lists of the settings, fonts and letters).</summary>
    Public Shared Function Impressoras_Instaladas() As List(Of String)
        Return System.Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().ToList()
    End Function

    ''' <summary>Reads the row of the computer; when it has none yet, a new row of this computer is started.</summary>
    Public Overrides Function Acha1(Condicao As Expression(Of Func(Of Configuracao_Impressoras, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If MyBase.Acha1(Condicao, Incluir, Novo_Contexto) Then Return True
        Nova_Linha()
        Linha.Nome_Computador = Ambiente.Computador_Atual.Nome
        Linha.MAC = Ambiente.Computador_Atual.MAC_Address
        Return False
    End Function

    ''' <summary>The copy ticket has a printer of its own only in the Corporate edition (Campo_Incorreto "Ticket Cópia").</summary>
    Public Shared Sub Validar(Linha As Configuracao_Impressoras, Corporate As Boolean)
        If Not Corporate AndAlso Not String.IsNullOrWhiteSpace(Linha.Impressora_Ticket_Copia) Then
            Throw New Campo_Incorreto("Ticket Cópia", "A impressora da cópia do ticket é exclusiva da versão Corporate.")
        End If
    End Sub

    Public Overrides Sub Gravar_Linha()
        Validar(Linha, Ambiente.Seguranca.Habilita_Corporate)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>The printer this computer uses for the kind of printing ("" for the system's default).</summary>
    Public Shared Function Impressora(Impressao As Impressoes) As String
        Dim Nome As String = Ambiente.Computador_Atual.Nome
        Dim MAC As String = Ambiente.Computador_Atual.MAC_Address
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Linha = Contexto.Set(Of Configuracao_Impressoras)().FirstOrDefault(Function(C) C.Nome_Computador = Nome AndAlso C.MAC = MAC)
            If Linha Is Nothing Then Return ""
            Select Case Impressao
                Case Impressoes.Ticket : Return If(Linha.Impressora_Ticket_Orcamento, "")
                Case Impressoes.Ticket_Copia : Return If(Linha.Impressora_Ticket_Copia, "")
                Case Impressoes.TEF : Return If(Linha.Impressora_TEF, "")
            End Select
            Return ""
        End Using
    End Function

End Class
