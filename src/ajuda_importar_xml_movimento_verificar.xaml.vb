Imports JaltaRioControls

Partial Public Class Ajuda_Importar_Xml_Movimento_Verificar

End Class
