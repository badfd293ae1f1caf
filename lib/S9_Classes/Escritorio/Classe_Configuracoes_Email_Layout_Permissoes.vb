
''' <summary>
''' What the user may do on the e-mail layouts screen: edit the layouts of each kind of e-mail
''' (CONFIG_LAYOUT_EMAIL_EDITAR_* of the screen Configuracao_Layout_Email).
''' </summary>
Public Class Classe_Configuracoes_Email_Layout_Permissoes
    Inherits Permissoes

    Public Sub New()
        MyBase.New("Configuracao_Layout_Email", Ordem_Usuario_Atual(),
                   "CONFIG_LAYOUT_EMAIL_EDITAR_COBRANCA", "CONFIG_LAYOUT_EMAIL_EDITAR_COTACAO_COMPRAS", "CONFIG_LAYOUT_EMAIL_EDITAR_DOCS",
                   "CONFIG_LAYOUT_EMAIL_EDITAR_ENTRADAS", "CONFIG_LAYOUT_EMAIL_EDITAR_NFCE", "CONFIG_LAYOUT_EMAIL_EDITAR_NFE",
                   "CONFIG_LAYOUT_EMAIL_EDITAR_PEDIDOS_COMPRA", "CONFIG_LAYOUT_EMAIL_EDITAR_VENDAS")
    End Sub

End Class
