Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail of the slips made for an account (screen Tela_Contas_Pagar_Receber_Lancamento): the customer they go
''' to and the slips attached, with the e-mail settings and layout the sending screen chooses.
''' </summary>
Public Class Classe_Envio_Email_Boleto
    Inherits BindableBase
    Implements IEnvio_Email

    Public ReadOnly Property Cliente As Cli_For
    Public ReadOnly Property Boletos As New ObservableCollection(Of JaltaRio_Boletos.Boleto)

    Public Sub New(Cliente As Cli_For, Boletos As IEnumerable(Of JaltaRio_Boletos.Boleto))
        Me.Cliente = Cliente
        If Boletos IsNot Nothing Then
            For Each Boleto In Boletos
                Me.Boletos.Add(Boleto)
            Next
        End If
        Permissoes = New Permissoes_Email("Tela_Contas_Pagar_Receber_Lancamento", If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
    End Sub

    Public ReadOnly Property Tipo As Enumerador.Tipo_Tela_Email Implements IEnvio_Email.Tipo
        Get
            Return Enumerador.Tipo_Tela_Email.Financeiro
        End Get
    End Property

    Public Property Ordem_Configuracao_Email As Integer Implements IEnvio_Email.Ordem_Configuracao_Email
    Public Property Ordem_Configuracao_Email_Layout As Integer Implements IEnvio_Email.Ordem_Configuracao_Email_Layout
    Public ReadOnly Property Permissoes As Permissoes_Email Implements IEnvio_Email.Permissoes

    ''' <summary>The e-mail needs its customer and at least one slip.</summary>
    Public Sub Validar() Implements IEnvio_Email.Validar
        If Cliente Is Nothing Then Throw New Campo_Obrigatorio_Branco("Cliente")
        If Boletos.Count = 0 Then Throw New Campo_Incorreto("Boleto", "Não há boletos para enviar.")
    End Sub

    ''' <summary>The sending was given up: the slips are no longer attached.</summary>
    Public Sub Cancelou_Enviar_Email() Implements IEnvio_Email.Cancelou_Enviar_Email
        Boletos.Clear()
    End Sub

End Class
