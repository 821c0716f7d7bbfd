#Region "Imports"

Imports System.Resources
Imports Telbebex.CommonModule
Imports Telbebex.DBModule
Imports Telbebex.CommonModule.DBModule
Imports Telbebex.ConfigurationModule
Imports Telbebex.CommonModule.ConfigurationModule
Imports Telbebex.CommonModule.ProjectData
Imports Telbebex.CommonModule.Classes
Imports Telbebex.CommonModule.Controls
Imports Telbebex.CommonModule.Enums
Imports System.Windows.Forms
Imports Telbebex.CommonModule.Forms
Imports Telbebex.Controls
Imports Telbebex.DBModule.Classes
Imports Telbebex.Dictionary


Imports MessageBox = Telbebex.CommonModule.Messager.MessageBox
Imports SettingsCollection = Telbebex.CommonModule.ConfigurationModule.SettingsCollection

#End Region

Namespace Setup
Partial Public Class SetupForm
    Inherits MIForm

#Region "Components"
#End Region

End Class
End Namespace
