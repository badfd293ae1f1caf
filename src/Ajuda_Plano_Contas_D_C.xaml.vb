Imports System.Windows.Resources

''' <summary>
''' Adds no members; everything comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Plano_Contas_D_C : Inherits JaltaRioControls.JaltaRioPopup

End Class
