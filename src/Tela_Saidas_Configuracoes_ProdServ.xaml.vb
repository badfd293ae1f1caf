' Holds this screen's code-behind class. Every region in it is empty, so the class adds no fields,
' events or methods of its own.
Imports S9_Ambiente

Imports S9_Classe_Dados

Public Class Tela_Saidas_Configuracoes_ProdServ

#Region " 01 Variáveis & Auxiliares "

#End Region

#Region "02 Delegates"

#End Region

#Region "03 Eventos"

#End Region

#Region "04 Propriedades"

#End Region

#Region "05 Construtores"

#End Region

#Region " 06 Metodos"

#End Region

#Region " 07 Funcoes"

#End Region

#Region " 08 Eventos Controles"


#End Region

#Region "09 Métodos Auxiliares"


#End Region

End Class
