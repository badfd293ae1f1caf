''' <summary>
''' No members of its own. Behaviour comes from JaltaRioPopup and the XAML.
''' </summary>
Public Class Ajuda_Importar_Xml_Preco_Remarcacao


End Class
