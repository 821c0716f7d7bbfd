''' <summary>
''' The typed DataSet of the price-change list and the revaluation preview (document layouts read
''' it): MyCompany, the registration of the user's object, and ItemPrices, each good's ten sale
''' prices before (Old…) and after the change, the selected price and the stock.
''' </summary>
Public Class ChangePricesDataSet
    Inherits DataSet

    ''' <summary>
    ''' Both tables are assigned once in the constructor, which a ReadOnly auto-property allows, so
    ''' callers always get the same instances that sit in Tables.
    ''' </summary>
    Public ReadOnly Property MyCompany As MyCompanyDataTable
    Public ReadOnly Property ItemPrices As ItemPricesDataTable

    ''' <summary>
    ''' Each table is added to Tables under its own name, "MyCompany" or "ItemPrices". Those names
    ''' are what a layout or a lookup such as Tables("ItemPrices") finds, so a table that was built
    ''' but not added would not be found that way.
    ''' </summary>
    Public Sub New()
        DataSetName = "ChangePricesDataSet"
        MyCompany = New MyCompanyDataTable()
        ItemPrices = New ItemPricesDataTable()
        Tables.Add(MyCompany)
        Tables.Add(ItemPrices)
    End Sub

    ''' <summary>
    ''' Holds only text columns, and every property of MyCompanyRow reads its column through CStr.
    ''' </summary>
    Public Class MyCompanyDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("MyCompany")
            ' Each column name must match the string index used by the MyCompanyRow property of
            ' the same name. Renaming one without the other makes that property throw
            ' ArgumentException at run time. Adding a name twice throws DuplicateNameException.
            Columns.Add("CompanyName", GetType(String))
            Columns.Add("MOL", GetType(String))
            Columns.Add("Bulstat", GetType(String))
            Columns.Add("City", GetType(String))
            Columns.Add("Address", GetType(String))
            Columns.Add("Phone", GetType(String))
            Columns.Add("Fax", GetType(String))
            Columns.Add("Email", GetType(String))
            Columns.Add("VatID", GetType(String))
            Columns.Add("BankCode", GetType(String))
            Columns.Add("BankName", GetType(String))
            Columns.Add("BankAccount", GetType(String))
            Columns.Add("Note1", GetType(String))
            Columns.Add("Note2", GetType(String))
            ' No column gets a DefaultValue, so a new row holds DBNull in every column until it is
            ' set.
            Columns.Add("UserName", GetType(String))
        End Sub

        ''' <summary>
        ''' The cast always succeeds because NewRowFromBuilder makes every row of this table a
        ''' MyCompanyRow. An index outside 0 to Rows.Count - 1 throws IndexOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As MyCompanyRow
            Get
                Return CType(Rows(index), MyCompanyRow)
            End Get
        End Property

        ''' <summary>
        ''' The row returned is detached: it has the table's columns but is not in Rows until the
        ''' caller passes it to Rows.Add. Filling it and skipping the add leaves the table empty.
        ''' </summary>
        Public Function NewMyCompanyRow() As MyCompanyRow
            Return CType(NewRow(), MyCompanyRow)
        End Function

        ''' <summary>
        ''' DataTable calls this whenever it creates a row, both from NewRow and when rows are
        ''' loaded or imported. That is why the indexer and NewMyCompanyRow can cast without a
        ''' check.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New MyCompanyRow(builder)
        End Function

        ''' <summary>
        ''' Tells the table which class its rows are, so the row arrays the table builds match what
        ''' NewRowFromBuilder creates.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(MyCompanyRow)
        End Function
    End Class

    Public Class MyCompanyRow
        Inherits DataRow

        ''' <summary>
        ''' Friend limits construction to this assembly, and in practice to the table, since a
        ''' DataRowBuilder only comes from DataTable.
        ''' </summary>
        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Each getter converts the stored object with CStr. On a column that was never set this
        ''' meets DBNull and throws InvalidCastException, so readers must fill every column or check
        ''' IsNull first. Each setter writes back under the same column name.
        ''' </summary>
        Public Property CompanyName As String
            Get
                Return CStr(Me("CompanyName"))
            End Get
            Set(value As String)
                Me("CompanyName") = value
            End Set
        End Property
        Public Property MOL As String
            Get
                Return CStr(Me("MOL"))
            End Get
            Set(value As String)
                Me("MOL") = value
            End Set
        End Property
        Public Property Bulstat As String
            Get
                Return CStr(Me("Bulstat"))
            End Get
            Set(value As String)
                Me("Bulstat") = value
            End Set
        End Property
        Public Property City As String
            Get
                Return CStr(Me("City"))
            End Get
            Set(value As String)
                Me("City") = value
            End Set
        End Property
        Public Property Address As String
            Get
                Return CStr(Me("Address"))
            End Get
            Set(value As String)
                Me("Address") = value
            End Set
        End Property
        Public Property Phone As String
            Get
                Return CStr(Me("Phone"))
            End Get
            Set(value As String)
                Me("Phone") = value
            End Set
        End Property
        Public Property Fax As String
            Get
                Return CStr(Me("Fax"))
            End Get
            Set(value As String)
                Me("Fax") = value
            End Set
        End Property
        Public Property Email As String
            Get
                Return CStr(Me("Email"))
            End Get
            Set(value As String)
                Me("Email") = value
            End Set
        End Property
        Public Property VatID As String
            Get
                Return CStr(Me("VatID"))
            End Get
            Set(value As String)
                Me("VatID") = value
            End Set
        End Property
        Public Property BankCode As String
            Get
                Return CStr(Me("BankCode"))
            End Get
            Set(value As String)
                Me("BankCode") = value
            End Set
        End Property
        Public Property BankName As String
            Get
                Return CStr(Me("BankName"))
            End Get
            Set(value As String)
                Me("BankName") = value
            End Set
        End Property
        Public Property BankAccount As String
            Get
                Return CStr(Me("BankAccount"))
            End Get
            Set(value As String)
                Me("BankAccount") = value
            End Set
        End Property
        Public Property Note1 As String
            Get
                Return CStr(Me("Note1"))
            End Get
            Set(value As String)
                Me("Note1") = value
            End Set
        End Property
        Public Property Note2 As String
            Get
                Return CStr(Me("Note2"))
            End Get
            Set(value As String)
                Me("Note2") = value
            End Set
        End Property
        Public Property UserName As String
            Get
                Return CStr(Me("UserName"))
            End Get
            Set(value As String)
                Me("UserName") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' VAT and prices are Double and the quantity is Decimal. A product such as Qtty * PriceOut1
    ''' comes out as Double, because VB widens Decimal to Double.
    ''' </summary>
    Public Class ItemPricesDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ItemPrices")
            ' The ten PriceOut columns and the ten OldPriceOut columns are separate, so setting
            ' PriceOutN never touches OldPriceOutN. Whoever fills a row sets both to show a
            ' change, for example OldPriceOut1 = 10 and PriceOut1 = 11 for a rise of one.
            Columns.Add("Code", GetType(String))
            Columns.Add("Name", GetType(String))
            Columns.Add("Measure", GetType(String))
            Columns.Add("VATPercent", GetType(Double))
            Columns.Add("PriceOut1", GetType(Double))
            Columns.Add("PriceOut2", GetType(Double))
            Columns.Add("PriceOut3", GetType(Double))
            Columns.Add("PriceOut4", GetType(Double))
            Columns.Add("PriceOut5", GetType(Double))
            Columns.Add("PriceOut6", GetType(Double))
            Columns.Add("PriceOut7", GetType(Double))
            Columns.Add("PriceOut8", GetType(Double))
            Columns.Add("PriceOut9", GetType(Double))
            Columns.Add("PriceOut10", GetType(Double))
            Columns.Add("OldPriceOut1", GetType(Double))
            Columns.Add("OldPriceOut2", GetType(Double))
            Columns.Add("OldPriceOut3", GetType(Double))
            Columns.Add("OldPriceOut4", GetType(Double))
            Columns.Add("OldPriceOut5", GetType(Double))
            Columns.Add("OldPriceOut6", GetType(Double))
            Columns.Add("OldPriceOut7", GetType(Double))
            Columns.Add("OldPriceOut8", GetType(Double))
            Columns.Add("OldPriceOut9", GetType(Double))
            Columns.Add("OldPriceOut10", GetType(Double))
            ' SelectedPrice and OldSelectedPrice are independent columns as well. Nothing here
            ' ties them to a particular PriceOutN.
            Columns.Add("SelectedPrice", GetType(Double))
            Columns.Add("OldSelectedPrice", GetType(Double))
            ' Qtty is the only Decimal column, so its getter uses CDec while every price getter
            ' uses CDbl.
            Columns.Add("Qtty", GetType(Decimal))
        End Sub

        ''' <summary>
        ''' The cast relies on NewRowFromBuilder below, exactly as in MyCompanyDataTable. An index
        ''' out of range throws IndexOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As ItemPricesRow
            Get
                Return CType(Rows(index), ItemPricesRow)
            End Get
        End Property

        ''' <summary>
        ''' The new row is detached, like NewMyCompanyRow, and must be added with Rows.Add. This
        ''' table has no add helper of its own.
        ''' </summary>
        Public Function NewItemPricesRow() As ItemPricesRow
            Return CType(NewRow(), ItemPricesRow)
        End Function

        ''' <summary>
        ''' Every row this table creates, from NewRow or from a load, is an ItemPricesRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New ItemPricesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ItemPricesRow)
        End Function
    End Class

    Public Class ItemPricesRow
        Inherits DataRow

        ''' <summary>
        ''' Only the table, through its DataRowBuilder, constructs rows.
        ''' </summary>
        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Code As String
            Get
                Return CStr(Me("Code"))
            End Get
            Set(value As String)
                Me("Code") = value
            End Set
        End Property
        Public Property Name As String
            Get
                Return CStr(Me("Name"))
            End Get
            Set(value As String)
                Me("Name") = value
            End Set
        End Property
        Public Property Measure As String
            Get
                Return CStr(Me("Measure"))
            End Get
            Set(value As String)
                Me("Measure") = value
            End Set
        End Property
        ''' <summary>
        ''' The numeric getters throw InvalidCastException on DBNull, just like the string ones. A
        ''' row with an unset price therefore can't be read through its property, and a price meant
        ''' to be zero has to be stored as 0.
        ''' </summary>
        Public Property VATPercent As Double
            Get
                Return CDbl(Me("VATPercent"))
            End Get
            Set(value As Double)
                Me("VATPercent") = value
            End Set
        End Property
        ''' <summary>
        ''' The PriceOut and OldPriceOut properties differ only in the column name they index, so
        ''' both sets behave the same on DBNull and on assignment.
        ''' </summary>
        Public Property PriceOut1 As Double
            Get
                Return CDbl(Me("PriceOut1"))
            End Get
            Set(value As Double)
                Me("PriceOut1") = value
            End Set
        End Property
        Public Property PriceOut2 As Double
            Get
                Return CDbl(Me("PriceOut2"))
            End Get
            Set(value As Double)
                Me("PriceOut2") = value
            End Set
        End Property
        Public Property PriceOut3 As Double
            Get
                Return CDbl(Me("PriceOut3"))
            End Get
            Set(value As Double)
                Me("PriceOut3") = value
            End Set
        End Property
        Public Property PriceOut4 As Double
            Get
                Return CDbl(Me("PriceOut4"))
            End Get
            Set(value As Double)
                Me("PriceOut4") = value
            End Set
        End Property
        Public Property PriceOut5 As Double
            Get
                Return CDbl(Me("PriceOut5"))
            End Get
            Set(value As Double)
                Me("PriceOut5") = value
            End Set
        End Property
        Public Property PriceOut6 As Double
            Get
                Return CDbl(Me("PriceOut6"))
            End Get
            Set(value As Double)
                Me("PriceOut6") = value
            End Set
        End Property
        Public Property PriceOut7 As Double
            Get
                Return CDbl(Me("PriceOut7"))
            End Get
            Set(value As Double)
                Me("PriceOut7") = value
            End Set
        End Property
        Public Property PriceOut8 As Double
            Get
                Return CDbl(Me("PriceOut8"))
            End Get
            Set(value As Double)
                Me("PriceOut8") = value
            End Set
        End Property
        Public Property PriceOut9 As Double
            Get
                Return CDbl(Me("PriceOut9"))
            End Get
            Set(value As Double)
                Me("PriceOut9") = value
            End Set
        End Property
        Public Property PriceOut10 As Double
            Get
                Return CDbl(Me("PriceOut10"))
            End Get
            Set(value As Double)
                Me("PriceOut10") = value
            End Set
        End Property
        Public Property OldPriceOut1 As Double
            Get
                Return CDbl(Me("OldPriceOut1"))
            End Get
            Set(value As Double)
                Me("OldPriceOut1") = value
            End Set
        End Property
        Public Property OldPriceOut2 As Double
            Get
                Return CDbl(Me("OldPriceOut2"))
            End Get
            Set(value As Double)
                Me("OldPriceOut2") = value
            End Set
        End Property
        Public Property OldPriceOut3 As Double
            Get
                Return CDbl(Me("OldPriceOut3"))
            End Get
            Set(value As Double)
                Me("OldPriceOut3") = value
            End Set
        End Property
        Public Property OldPriceOut4 As Double
            Get
                Return CDbl(Me("OldPriceOut4"))
            End Get
            Set(value As Double)
                Me("OldPriceOut4") = value
            End Set
        End Property
        Public Property OldPriceOut5 As Double
            Get
                Return CDbl(Me("OldPriceOut5"))
            End Get
            Set(value As Double)
                Me("OldPriceOut5") = value
            End Set
        End Property
        Public Property OldPriceOut6 As Double
            Get
                Return CDbl(Me("OldPriceOut6"))
            End Get
            Set(value As Double)
                Me("OldPriceOut6") = value
            End Set
        End Property
        Public Property OldPriceOut7 As Double
            Get
                Return CDbl(Me("OldPriceOut7"))
            End Get
            Set(value As Double)
                Me("OldPriceOut7") = value
            End Set
        End Property
        Public Property OldPriceOut8 As Double
            Get
                Return CDbl(Me("OldPriceOut8"))
            End Get
            Set(value As Double)
                Me("OldPriceOut8") = value
            End Set
        End Property
        Public Property OldPriceOut9 As Double
            Get
                Return CDbl(Me("OldPriceOut9"))
            End Get
            Set(value As Double)
                Me("OldPriceOut9") = value
            End Set
        End Property
        Public Property OldPriceOut10 As Double
            Get
                Return CDbl(Me("OldPriceOut10"))
            End Get
            Set(value As Double)
                Me("OldPriceOut10") = value
            End Set
        End Property
        ''' <summary>
        ''' Stored and read as Double, like the ten prices.
        ''' </summary>
        Public Property SelectedPrice As Double
            Get
                Return CDbl(Me("SelectedPrice"))
            End Get
            Set(value As Double)
                Me("SelectedPrice") = value
            End Set
        End Property
        Public Property OldSelectedPrice As Double
            Get
                Return CDbl(Me("OldSelectedPrice"))
            End Get
            Set(value As Double)
                Me("OldSelectedPrice") = value
            End Set
        End Property
        ''' <summary>
        ''' CDec returns a stored Decimal unchanged, so an exact quantity such as 0.1 stays exact. A
        ''' Double column could only approximate it.
        ''' </summary>
        Public Property Qtty As Decimal
            Get
                Return CDec(Me("Qtty"))
            End Get
            Set(value As Decimal)
                Me("Qtty") = value
            End Set
        End Property
    End Class
End Class
