#Region "Imports"
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados.S9_Allin

Imports System.Data.Entity
Imports System.Data.Linq.DataContext

Imports S9_Telas.S9_Diversos
Imports S9_Telas.S9_Objetos_de_Excecao

Imports S9_Ambiente.S9_Funcoes_Ambiente

Imports S9_Classes.S9_Funcoes

Imports S9_Sync_Classes.S9_Classes_de_Dados.ModuloAdmin.TabelaCadastralEmpresas
Imports S9_Sync_Classes.S9_Classes_de_Dados.ModuloPdv.TabelasPdv

Imports S9_Utilitarios_Dados.S9_Classe_Dados.BaseDados
Imports S9_Utilitarios_Dados.S9_Classe_Dados.Log
Imports S9_Utilitarios_Dados.S9_Classe_Dados.TabelasCadastrais
Imports S9_Utilitarios_Dados.S9_Classe_Dados.TabelasEstoque

Imports S9_Objetos
#End Region



Partial Public Class ProductServiceVisibleFieldsSettings


End Class
