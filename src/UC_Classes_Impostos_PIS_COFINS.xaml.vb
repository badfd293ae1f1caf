' Gives a tax-settings screen access to its two PIS/COFINS child controls, one for products and
' one for services, and to the enclosing configuration screen, and lets it switch each child
' between enabled and disabled. The children are fetched from Slider_Impostos by type, and the
' parent by a logical-tree search from this control. Each result is cached in a Static local,
' which in Visual Basic lives once per instance. A Nothing result is not cached, so the lookup
' runs again on the next access. Mostra_Esconde_Abas_Produtos_Servicos is the only consumer of the
' child properties and handles the two children independently.
Imports JaltaRio_Funcoes

Partial Public Class UC_Classes_Impostos_PIS_COFINS
    Public ReadOnly Property UC_Impostos_Outros_PIS_COFINS As UC_Classes_Impostos_Imposto_PIS_COFINS
        Get
            ' A Static local keeps the found control across calls, so Retorna_UserControl runs
            ' only until it first returns something other than Nothing.
            Static Uc_Ret As UC_Classes_Impostos_Imposto_PIS_COFINS = Nothing
            If Uc_Ret Is Nothing Then Uc_Ret = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_PIS_COFINS)()
            Return Uc_Ret
        End Get
    End Property

    Public ReadOnly Property UC_Impostos_Outros_PIS_COFINS_Servico As UC_Classes_Impostos_Imposto_PIS_COFINS_Servico
        Get
            Static Uc_Ret As UC_Classes_Impostos_Imposto_PIS_COFINS_Servico = Nothing
            If Uc_Ret Is Nothing Then Uc_Ret = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_PIS_COFINS_Servico)()
            Return Uc_Ret
        End Get
    End Property

    Public ReadOnly Property Tela_Pai As Tela_Configurar_Classes_Impostos
        Get
            Static Uc_Ret As Tela_Configurar_Classes_Impostos
            ' Searches upward from Me through the logical tree for the first
            ' Tela_Configurar_Classes_Impostos and caches it, like the child properties.
            If Uc_Ret Is Nothing Then Uc_Ret = Arvore_Logica.Localiza_Logical_Parent(Of Tela_Configurar_Classes_Impostos)(Me, Nothing)
            Return Uc_Ret
        End Get
    End Property

    Public Sub Mostra_Esconde_Abas_Produtos_Servicos(Exibir_Prod As Boolean, Exibir_Serv As Boolean)
        ' A disabled child shows its overlay, drops to 0.65 opacity and stops taking input. An
        ' enabled child hides the overlay and returns to full opacity.
        If Exibir_Prod = False Then
            UC_Impostos_Outros_PIS_COFINS.Tela_Desabilitada_PIS_COFINS.Exibir()
            UC_Impostos_Outros_PIS_COFINS.Tela_Em_Si_PIS_COFINS.Animar_Opacidade(, 0.65)
            UC_Impostos_Outros_PIS_COFINS.Tela_Em_Si_PIS_COFINS.IsEnabled = False

        Else
            ' The callback sets Hidden rather than Collapsed, so the hidden overlay still keeps
            ' its layout space.
            UC_Impostos_Outros_PIS_COFINS.Tela_Desabilitada_PIS_COFINS.Ocultar(Sub()
                                                                                   UC_Impostos_Outros_PIS_COFINS.Tela_Desabilitada_PIS_COFINS.Visibility = Windows.Visibility.Hidden
                                                                               End Sub)
            UC_Impostos_Outros_PIS_COFINS.Tela_Em_Si_PIS_COFINS.Animar_Opacidade(, 1)
            UC_Impostos_Outros_PIS_COFINS.Tela_Em_Si_PIS_COFINS.IsEnabled = True
        End If
        ' The service flag does not depend on the product flag, so (True, False) enables the
        ' product control and disables the service control.
        If Exibir_Serv = False Then
            UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Desabilitada_PIS_COFINS.Exibir()
            UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Em_Si_PIS_COFINS.Animar_Opacidade(, 0.65)
            UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Em_Si_PIS_COFINS.IsEnabled = False

        Else
            UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Desabilitada_PIS_COFINS.Ocultar(Sub()
                                                                                           UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Desabilitada_PIS_COFINS.Visibility = Windows.Visibility.Hidden
                                                                                       End Sub)
            UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Em_Si_PIS_COFINS.Animar_Opacidade(, 1)
            UC_Impostos_Outros_PIS_COFINS_Servico.Tela_Em_Si_PIS_COFINS.IsEnabled = True
        End If
    End Sub
End Class
