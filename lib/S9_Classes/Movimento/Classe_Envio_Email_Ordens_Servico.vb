Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail of a service order (screens of the order's entry and follow-up): the e-mail settings it goes with (the
''' chosen ones or the first there are) and its layout (the chosen one or the default of the service orders' kind),
''' under the e-mail permissions of the service order screens.
''' </summary>
Public Class Classe_Envio_Email_Ordens_Servico
    Inherits BindableBase
    Implements IEnvio_Email

    ''' <summary>The service order sent.</summary>
    Public ReadOnly Property Controlador_Ordem_Servico As Classe_Saida_Tela_Ordem_Servico

    Public Sub New(Controlador_Ordem_Servico As Classe_Saida_Tela_Ordem_Servico)
        Me.Controlador_Ordem_Servico = Controlador_Ordem_Servico
        Permissoes = New Permissoes_Email("Ordem_Servico", If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
    End Sub

    Public ReadOnly Property Tipo As Enumerador.Tipo_Tela_Email Implements IEnvio_Email.Tipo
        Get
            Return Enumerador.Tipo_Tela_Email.DAV_OS
        End Get
    End Property

    Public Property Ordem_Configuracao_Email As Integer Implements IEnvio_Email.Ordem_Configuracao_Email
    Public Property Ordem_Configuracao_Email_Layout As Integer Implements IEnvio_Email.Ordem_Configuracao_Email_Layout
    Public ReadOnly Property Permissoes As Permissoes_Email Implements IEnvio_Email.Permissoes

    ''' <summary>
    ''' The order must be written; the e-mail settings (the chosen or the first) and the layout (the chosen or the service
    ''' orders' default) must exist, and become the e-mail's.
    ''' </summary>
    Public Sub Validar() Implements IEnvio_Email.Validar
        _Escolhidos = (Ordem_Configuracao_Email, Ordem_Configuracao_Email_Layout)
        If Controlador_Ordem_Servico Is Nothing OrElse Controlador_Ordem_Servico.Linha Is Nothing OrElse Controlador_Ordem_Servico.Linha.Ordem = 0 Then
            Throw New Campo_Incorreto("OS", "Encontre ou grave uma O.S. antes.")
        End If
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email)
            If Config Is Nothing Then Throw New Campo_Obrigatorio_Branco("Configuração para Envio")
            Ordem_Configuracao_Email = Config.Ordem
            Dim Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Configuracao_Email_Layout, Tipo)
            If Layout Is Nothing Then Throw New Campo_Obrigatorio_Branco("Layout do E-mail")
            Ordem_Configuracao_Email_Layout = Layout.Ordem
        End Using
    End Sub

    ''' <summary>
    ''' The order's extract, as its screens print it (its number, customer, date, item, details and the products and
    ''' services of its movement with their values), as a PDF to go with the e-mail.
    ''' </summary>
    Public Function Extrato_Pdf() As Byte()
        Dim Extrato As New Classe_OS_Extrato_Relatorio(Controlador_Ordem_Servico.Controlador_Movimento_Ordem_Servico.Linha.Ordem,
                                                       Controlador_Ordem_Servico.Controlador_Configuracao_Geral)
        Extrato.Pesquisar_Ordem_Servico(False)
        Return Modulo_Relatorios.Pdf_Texto(Extrato.Linhas_Texto())
    End Function

    Private _Escolhidos As (Configuracao As Integer, Layout As Integer)

    ''' <summary>The sending was given up: the settings and layout are again those chosen before Validar filled them in.</summary>
    Public Sub Cancelou_Enviar_Email() Implements IEnvio_Email.Cancelou_Enviar_Email
        Ordem_Configuracao_Email = _Escolhidos.Configuracao
        Ordem_Configuracao_Email_Layout = _Escolhidos.Layout
    End Sub

End Class
