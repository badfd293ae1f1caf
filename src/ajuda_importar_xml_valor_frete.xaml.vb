Imports JaltaRioControls
Partial Public Class Ajuda_Importar_Xml_Valor_Frete

End Class
