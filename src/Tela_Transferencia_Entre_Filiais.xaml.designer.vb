Partial Public Class Tela_Transferencia_Entre_Filiais

    '''<summary>
    '''Tela_Raiz control.
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Tela_Em_Si control.
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Botoes_Controle_Tela control.
    '''</summary>
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    '''<summary>
    '''Cab_Nome control.
    '''</summary>
    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Grid_Num_Transf control.
    '''</summary>
    Friend WithEvents Grid_Num_Transf As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Label_Data_Criacao control.
    '''</summary>
    Friend WithEvents Label_Data_Criacao As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Label_Criada_Por control.
    '''</summary>
    Friend WithEvents Label_Criada_Por As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Label_Data_Confirmacao control.
    '''</summary>
    Friend WithEvents Label_Data_Confirmacao As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Label_Confirmado_Por control.
    '''</summary>
    Friend WithEvents Label_Confirmado_Por As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Menu_Opcoes_Transferencia control.
    '''</summary>
    Friend WithEvents Menu_Opcoes_Transferencia As Global.System.Windows.Controls.Menu

    '''<summary>
    '''MenuItem_Opcoes_Transferencia control.
    '''</summary>
    Friend WithEvents MenuItem_Opcoes_Transferencia As Global.JaltaRioControls.JaltaRioMenuItem

    '''<summary>
    '''Menu_Configurar_Tela_Transferencia control.
    '''</summary>
    Friend WithEvents Menu_Configurar_Tela_Transferencia As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Grid_Abas control.
    '''</summary>
    Friend WithEvents Grid_Abas As Global.System.Windows.Controls.Grid

    '''<summary>
    '''Rec_Aba_Origem control.
    '''</summary>
    Friend WithEvents Rec_Aba_Origem As Global.System.Windows.Controls.ContentControl

    '''<summary>
    '''Rec_Aba_Destino control.
    '''</summary>
    Friend WithEvents Rec_Aba_Destino As Global.System.Windows.Controls.ContentControl

    '''<summary>
    '''Slider_Menu control.
    '''</summary>
    Friend WithEvents Slider_Menu As Global.JaltaRioControls.JaltaRioSlider

    '''<summary>
    '''Aba_Geral control.
    '''</summary>
    Friend WithEvents Aba_Geral As Global.JaltaRioControls.JaltaRioSliderItem

    '''<summary>
    '''Aba_Produtos control.
    '''</summary>
    Friend WithEvents Aba_Produtos As Global.JaltaRioControls.JaltaRioSliderItem

    '''<summary>
    '''Busca_Lateral control.
    '''</summary>
    Friend WithEvents Busca_Lateral As Global.JaltaRioControls.JaltaRioBuscaLateral

    '''<summary>
    '''Grid_Host control.
    '''</summary>
    Friend WithEvents Grid_Host As Global.System.Windows.Controls.Grid

    '''<summary>
    '''B_Iniciar_Transferencia control.
    '''</summary>
    Friend WithEvents B_Iniciar_Transferencia As Global.JaltaRioControls.JaltaRioButton_Gravar

    '''<summary>
    '''B_Novo control.
    '''</summary>
    Friend WithEvents B_Novo As Global.JaltaRioControls.JaltaRioButton

    '''<summary>
    '''B_Voltar control.
    '''</summary>
    Friend WithEvents B_Voltar As Global.JaltaRioControls.JaltaRioButton

    '''<summary>
    '''B_Apagar control.
    '''</summary>
    Friend WithEvents B_Apagar As Global.JaltaRioControls.JaltaRioButton

    '''<summary>
    '''B_Imprimir control.
    '''</summary>
    Friend WithEvents B_Imprimir As Global.JaltaRioControls.JaltaRioButton

    '''<summary>
    '''B_Desefetivar_Transferencia control.
    '''</summary>
    Friend WithEvents B_Desefetivar_Transferencia As Global.JaltaRioControls.JaltaRioButton

    '''<summary>
    '''B_Efetivar_Transferencia control.
    '''</summary>
    Friend WithEvents B_Efetivar_Transferencia As Global.JaltaRioControls.JaltaRioButton
End Class
