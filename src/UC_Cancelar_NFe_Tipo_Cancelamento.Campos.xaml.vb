''' <summary>
''' Holds a single public controller field that stays Nothing until something assigns it.
''' </summary>
Public Class UC_Cancelar_NFe_Tipo_Cancelamento

#Region "Propriedades"

    Public Controlador As S9_Classes.Controladores.Controlador_C_Nfe_Cancelar_NFe

#End Region

End Class
