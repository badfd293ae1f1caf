''' <summary>
''' A screen that hosts the fiscal menu (Menu_Fiscal_Conteudo): the menu shows its dialogs over the
''' screen's Tela_Raiz / Tela_Em_Si and opens other screens through its Menu_Principal.
''' </summary>
Public Interface ITela_Pai_Menu_Fiscal

    ReadOnly Property Tela_Raiz As Grid
    ReadOnly Property Tela_Em_Si As Grid
    ReadOnly Property Menu_Principal As JaltaRioControls.JaltaRioMenu_Principal
    ReadOnly Property Menu_Fiscal As Menu_Fiscal_Conteudo

End Interface
