' Part of the AccountsSearchScreen user control, holding one routine that reports a fixed list of
' screen properties by name. The list covers the two title properties, the status visibility
' flags, the payment-group flags and the payment-form flags. Each name goes to
' Envia_Propriedade_Alterada in turn. No value is read or changed here, so the caller decides when
' the whole set is re-sent.
Imports S9_Classes
Imports S9_Classe_Dados.Contas
Imports S9_Funcoes.Contas
Imports S9_Ambiente
Imports S9_Excecao
Imports S9_Classe_Dados.S9_Fornec
Imports S9_Funcoes.S9_Fornec
Imports System.Data.Entity
Imports System.Data.Linq.SqlClient
Imports S9_Funcoes.S9_CRM
Imports S9_Classe_Dados.S9_CRM
Imports S9_Funcoes.S9_Estoque
Imports S9_Classe_Dados.S9_Estoque
Imports S9_Classe_Dados.S9_Bancos
Imports S9_Email
Imports S9_Classe_Dados.S9_RFID
Imports S9_Funcoes.S9_RFID
Imports JaltaRio_Funcoes.JaltaRio_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.S9_VDA
Imports S9_Classe_Dados.S9_VDA
Imports JaltaRio_Boletos
Imports System.Windows.Controls
Imports JaltaRioControls


Partial Public Class AccountsSearchScreen
    Inherits UserControl


#Region "Envia Propriedades Para Comboxes"
    ''' <summary>
    ''' Names are plain string literals, so each must match its property's name exactly. If a
    ''' property is renamed and its string here is not, the old name keeps being sent.
    ''' </summary>
    Private Sub Envia_Propriedade_Alterada_Das_Propriedades_Da_Tela()
        Envia_Propriedade_Alterada("Titulo_Tela")
        Envia_Propriedade_Alterada("Titulo_Tela_Underline")


        ' Nine status flags, from open through custodied, each sent on its own in a fixed order.
        Envia_Propriedade_Alterada("Visibilidade_Em_Aberto")
        Envia_Propriedade_Alterada("Visibilidade_Quitado")
        Envia_Propriedade_Alterada("Visibilidade_Cancelado")
        Envia_Propriedade_Alterada("Visibilidade_Somente_Renegociados")
        Envia_Propriedade_Alterada("Visibilidade_Devolvido")
        Envia_Propriedade_Alterada("Visibilidade_Descontado")
        Envia_Propriedade_Alterada("Visibilidade_Depositado")
        Envia_Propriedade_Alterada("Visibilidade_Repassado")
        Envia_Propriedade_Alterada("Visibilidade_Custodiado")

        ' Three group-level flags, for installments, cheques and cards.
        Envia_Propriedade_Alterada("Visibilidade_Forma_Grupo_Parcelamentos")
        Envia_Propriedade_Alterada("Visibilidade_Forma_Grupo_Cheques")
        Envia_Propriedade_Alterada("Visibilidade_Forma_Grupo_Cartoes")

        ' Seven flags, one per payment form, from boleto through the card types.
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Boleto")
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Carne")
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Carteira")
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Cheque")
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Cartao_Credito")
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Cartao_Debito")
        Envia_Propriedade_Alterada("Visibilidade_Formas_Pagamento_Cartao_Convenio")
    End Sub
#End Region


End Class
