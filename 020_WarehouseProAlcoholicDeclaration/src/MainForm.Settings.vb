' Holds part of the main form's state: controls declared WithEvents so their events can be handled
' through Handles clauses, plus auto-implemented settings properties for debugging, export,
' partner grouping and database type.
Imports Telbebex.Data

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Form Controls"

    Private WithEvents rtbInfoError As RichTextBox
    Private WithEvents tbCorrectionNumber As TextBox
    Private WithEvents dgvCompanyLicenses As DataGridView
    Private WithEvents chbIsNullType As CheckBox
    Private WithEvents colObjectsID As DataGridViewTextBoxColumn
    Private WithEvents colObjectsObjectiD As DataGridViewTextBoxColumn
    Private WithEvents colObjectsName As DataGridViewTextBoxColumn
    Private WithEvents colObjectsAddress As DataGridViewTextBoxColumn
    Private WithEvents colObjectsKPP As DataGridViewTextBoxColumn
    Private WithEvents colObjectsFsrarID As DataGridViewTextBoxColumn
    Private WithEvents chbEdit As CheckBox
    Private WithEvents udYear As NumericUpDown
    Private WithEvents dgvSuppliersLicenses As DataGridView
#End Region

#Region "Form Variables"

    ''' <summary>
    ''' Friend settings are visible only inside this assembly, while ExportFolder and
    ''' PartnersGroupIn are Public.
    ''' </summary>
    Friend Property DebugModule As Boolean
    Friend Property DebugMessageSQL As Boolean
    Friend Property IgnoreInactiveCodes As Boolean
    Public Property ExportFolder As String
    Public Property PartnersGroupIn As String
    ''' <summary>
    ''' Database.DatabaseTypes resolves through the imported Telbebex.Data namespace.
    ''' </summary>
    Friend Property DatabaseType As Database.DatabaseTypes

#End Region

End Class
