Imports S9_Ambiente

''' <summary>
''' A controller of the e-mails a screen sends through the e-mail panel (UC_Enviar_Email): the kind of e-mail (which
''' layouts it offers), the e-mail server settings and the layout chosen, the user's e-mail permissions, the check
''' before sending (Validar, throwing the field in error) and what is done when the sending is given up.
''' </summary>
Public Interface IEnvio_Email

    ReadOnly Property Tipo As Enumerador.Tipo_Tela_Email
    Property Ordem_Configuracao_Email As Integer
    Property Ordem_Configuracao_Email_Layout As Integer
    ReadOnly Property Permissoes As Permissoes_Email

    Sub Validar()
    Sub Cancelou_Enviar_Email()

End Interface
