''' <summary>
''' The typed part of the USA document layout: the table Tax with the document's Total, its
''' SubTotal without tax and the currency symbol. The other tables of that layout are filled
''' straight from the database.
''' </summary>
Public Class USADocumentsDataSet
    Inherits DataSet

    ''' <summary>
    ''' Assigned once in the constructor and added to Tables under the name "Tax", which is how a
    ''' layout finds it.
    ''' </summary>
    Public ReadOnly Property Tax As TaxDataTable

    Public Sub New()
        DataSetName = "USADocumentsDataSet"
        Tax = New TaxDataTable()
        Tables.Add(Tax)
    End Sub

    Public Class TaxDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Tax")
            ' The two amounts are Decimal and the symbol is text. None has a DefaultValue, so a
            ' new row holds DBNull until it is set.
            Columns.Add("Total", GetType(Decimal))
            Columns.Add("SubTotal", GetType(Decimal))
            Columns.Add("CurrencySymbol", GetType(String))
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As TaxRow
            Get
                Return CType(Rows(index), TaxRow)
            End Get
        End Property

        ''' <summary>
        ''' The row is detached until it is passed to AddTaxRow, which appends it to Rows.
        ''' </summary>
        Public Function NewTaxRow() As TaxRow
            Return CType(NewRow(), TaxRow)
        End Function

        Public Sub AddTaxRow(row As TaxRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Every row this table creates is a TaxRow, and the indexer's cast relies on that.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New TaxRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(TaxRow)
        End Function
    End Class

    Public Class TaxRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' The getters use CDec and CStr, which throw InvalidCastException while the column still
        ''' holds DBNull, so set all three columns before reading any of them.
        ''' </summary>
        Public Property Total As Decimal
            Get
                Return CDec(Me("Total"))
            End Get
            Set(value As Decimal)
                Me("Total") = value
            End Set
        End Property
        Public Property SubTotal As Decimal
            Get
                Return CDec(Me("SubTotal"))
            End Get
            Set(value As Decimal)
                Me("SubTotal") = value
            End Set
        End Property
        Public Property CurrencySymbol As String
            Get
                Return CStr(Me("CurrencySymbol"))
            End Get
            Set(value As String)
                Me("CurrencySymbol") = value
            End Set
        End Property
    End Class
End Class
