Imports System.Text.RegularExpressions
Imports Telbebex.Controls
Imports Telbebex.Data
Imports Telbebex.Setup

''' <summary>
''' Answers the topics that are not internal commands from the warehouse database that the settings
''' name. The topic is a table, a column and pairs of key column and value:
''' =RTD("Telbebex",,"goods","Name","Code","001") gives the Name of the good with code 001.
''' </summary>
Public Class Parser

    Private Shared ReadOnly ColumnName As New Regex("^\w+$")

#Region "  Private variables  "
    Private m_config As Configuration
    Private m_db As Database
    Private m_debugFlag As Boolean = False
#End Region

    ''' <summary>
    ''' Reads Warehouse Pro's settings: App.config in the application data folder, then the database
    ''' and user settings (VAT in prices, lots, discounts) from the warehouse database it names.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.m_config = New Configuration
        Try
            Me.m_db = DatabaseFactory.OpenDatabase(m_config)
            Me.m_config.Load(m_db)
        Catch ex As Exception
            ' Without the database the commands answer from App.config alone and the topics
            ' answer with the error.
            ErrorReport.ShowError(ex, "Parser", "")
        End Try
    End Sub

    ''' <summary>
    ''' When set, an error answer carries the exception's message.
    ''' </summary>
    Public Property DebugFlag() As Boolean
        Get
            Return m_debugFlag
        End Get
        Set(ByVal value As Boolean)
            m_debugFlag = value
        End Set
    End Property

    Public ReadOnly Property Config() As Configuration
        Get
            Return m_config
        End Get
    End Property

    ''' <summary>
    ''' The column of the first row whose key columns hold the given values; an empty string when
    ''' there is no such row or the value is NULL.
    ''' </summary>
    Public Function GetResult(ByVal Strings As Array) As Object
        Try
            Dim sql As String = "SELECT " & GetName(Strings, 1) & " FROM " & GetName(Strings, 0)
            Dim values As New ArrayList
            For i As Integer = 2 To Strings.Length - 2 Step 2
                sql &= If(i = 2, " WHERE ", " AND ") & GetName(Strings, i) & " = ?"
                values.Add(Strings.GetValue(i + 1).ToString.Trim)
            Next
            Dim res As Object = m_db.ExecuteScalar(sql, values.ToArray)
            If res Is Nothing OrElse IsDBNull(res) Then Return String.Empty
            Return res
        Catch ex As Exception
            If m_debugFlag Then Return "Parser error!!! -> " & ex.Message
            Return "Parser error"
        End Try
    End Function

    ''' <summary>
    ''' The VAT percent of the default VAT group, the one the new database leaves at ID 1.
    ''' </summary>
    Public Function GetDefaultVATPercent() As Double
        Return CDbl(m_db.ExecuteScalar("SELECT VATValue FROM vatgroups WHERE ID = ?", 1))
    End Function

    ''' <summary>
    ''' A table or column name of the topic, in brackets; anything but letters, digits and '_' is
    ''' refused, since names can't be passed as parameters.
    ''' </summary>
    Private Shared Function GetName(ByVal Strings As Array, ByVal index As Integer) As String
        Dim name As String = Strings.GetValue(index).ToString.Trim
        If Not ColumnName.IsMatch(name) Then Throw New ArgumentException("Not a name: " & name)
        Return "[" & name & "]"
    End Function

End Class
