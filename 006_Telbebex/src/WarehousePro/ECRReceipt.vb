Imports Telbebex.Common
Namespace WarehousePro

    ''' <summary>
    ''' Header of a receipt with the source documents behind it. Unset fields keep their type
    ''' defaults: 0 for the numbers, DateTime.MinValue for the dates, and Nothing for ECRID and
    ''' Description.
    ''' </summary>
    Public Class ECRReceipt
        ''' <summary>
        ''' This list is built once and exposed read-only, so SourceDocs is never Nothing and
        ''' callers fill this same list.
        ''' </summary>
        Private _sourceDocs As New List(Of ReceiptSource)
        ''' <summary>
        ''' Starts at 0 and is never assigned here, so an ID of 0 cannot be told apart from one that
        ''' was never set.
        ''' </summary>
        Private _receiptID As Integer
        ''' <summary>
        ''' The setter stores the value exactly as given, with no conversion between local and UTC
        ''' time, so the caller's DateTime Kind is kept.
        ''' </summary>
        Private _receiptDate As DateTime
        ''' <summary>
        ''' Defaults to the enum's zero value. This is the member defined as 0, or a bare 0 if
        ''' ReceiptTypes defines none.
        ''' </summary>
        Private _receiptType As ReceiptTypes
        Private _ECRID As String
        Private _description As String
        Private _externalInvoiceNumber As Integer
        Private _externalInvoiceDate As DateTime

        ''' <summary>
        ''' ReadOnly covers only the reference. Callers can still Add, Remove or Clear entries.
        ''' List(Of T) also accepts Nothing entries and the same ReceiptSource added twice, and
        ''' nothing here filters them.
        ''' </summary>
        Public ReadOnly Property SourceDocs As List(Of ReceiptSource)
            Get
                Return _sourceDocs
            End Get
        End Property
        ''' <summary>
        ''' The setter takes any Integer, including negative values, with no uniqueness or range
        ''' check.
        ''' </summary>
        Public Property ReceiptID As Integer
            Get
                Return _receiptID
            End Get
            Set(value As Integer)
                _receiptID = value
            End Set
        End Property
        ''' <summary>
        ''' No order is enforced against ExternalInvoiceDate, so a receipt dated before its invoice
        ''' is accepted as is.
        ''' </summary>
        Public Property ReceiptDate As DateTime
            Get
                Return _receiptDate
            End Get
            Set(value As DateTime)
                _receiptDate = value
            End Set
        End Property
        ''' <summary>
        ''' .NET does not validate enum assignments. A value cast from an Integer outside the
        ''' defined ReceiptTypes members is stored unchanged.
        ''' </summary>
        Public Property ReceiptType As ReceiptTypes
            Get
                Return _receiptType
            End Get
            Set(value As ReceiptTypes)
                _receiptType = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing and an empty string are different stored values here. Code that reads ECRID has
        ''' to handle both.
        ''' </summary>
        Public Property ECRID As String
            Get
                Return _ECRID
            End Get
            Set(value As String)
                _ECRID = value
            End Set
        End Property
        ''' <summary>
        ''' No length limit or trimming is applied. Whatever string is given, including Nothing, is
        ''' returned unchanged.
        ''' </summary>
        Public Property Description As String
            Get
                Return _description
            End Get
            Set(value As String)
                _description = value
            End Set
        End Property
        ''' <summary>
        ''' ExternalInvoiceNumber and ExternalInvoiceDate are stored as given. Nothing here requires
        ''' both or neither to be set.
        ''' </summary>
        Public Property ExternalInvoiceNumber As Integer
            Get
                Return _externalInvoiceNumber
            End Get
            Set(value As Integer)
                _externalInvoiceNumber = value
            End Set
        End Property
        ''' <summary>
        ''' A DateTime carries a time of day too. Comparing it with a date-only value needs .Date on
        ''' both sides, or 10:30 on the same day will not match midnight.
        ''' </summary>
        Public Property ExternalInvoiceDate As DateTime
            Get
                Return _externalInvoiceDate
            End Get
            Set(value As DateTime)
                _externalInvoiceDate = value
            End Set
        End Property




    End Class


    ''' <summary>
    ''' One document behind a receipt. OperType and Acct are kept apart from SourceOpertype and
    ''' SourceAcct. Nothing here links the two pairs or checks Total against the receipt's amounts.
    ''' </summary>
    Public Class ReceiptSource
        ''' <summary>
        ''' TOperType comes from CommonModule through the Telbebex.Common import. Until it is set,
        ''' it holds that type's zero value.
        ''' </summary>
        Private _operType As CommonModule.TOperType
        Private _acct As Integer
        ''' <summary>
        ''' As a Double, Total drifts when several sources are summed. For example, 0.1 + 0.2 gives
        ''' 0.30000000000000004.
        ''' </summary>
        Private _total As Double
        ''' <summary>
        ''' Stays Nothing until assigned, so readers must test for Nothing before using it.
        ''' </summary>
        Private _RefundParameters As RefundParameters
        ''' <summary>
        ''' Starts at TOperType's zero value, like _operType. Setting one of the two never changes
        ''' the other.
        ''' </summary>
        Private _SourceOpertype As CommonModule.TOperType
        Private _SourceAcct As Integer
        ''' <summary>
        ''' Nothing checks this value against the other sources of the same receipt, so two entries
        ''' can hold the same serial number.
        ''' </summary>
        Private _UniqueSerialNumber As String

        Public Property OperType As CommonModule.TOperType
            Get
                Return _operType
            End Get
            Set(value As CommonModule.TOperType)
                _operType = value
            End Set
        End Property
        Public Property Acct As Integer
            Get
                Return _acct
            End Get
            Set(value As Integer)
                _acct = value
            End Set
        End Property
        ''' <summary>
        ''' Zero, negative, NaN and infinite values are all stored without a check.
        ''' </summary>
        Public Property Total As Double
            Get
                Return _total
            End Get
            Set(value As Double)
                _total = value
            End Set
        End Property
        ''' <summary>
        ''' The setter accepts Nothing, which puts the field back into its unset state.
        ''' </summary>
        Public Property RefundParameters As RefundParameters
            Get
                Return _RefundParameters
            End Get
            Set(value As RefundParameters)
                _RefundParameters = value
            End Set
        End Property
        Public Property SourceOpertype As CommonModule.TOperType
            Get
                Return _SourceOpertype
            End Get
            Set(value As CommonModule.TOperType)
                _SourceOpertype = value
            End Set
        End Property
        ''' <summary>
        ''' SourceAcct and Acct are both plain Integers with no link between them. A copy of one is
        ''' never made into the other.
        ''' </summary>
        Public Property SourceAcct As Integer
            Get
                Return _SourceAcct
            End Get
            Set(value As Integer)
                _SourceAcct = value
            End Set
        End Property

        ''' <summary>
        ''' No format or length rule is applied, and Nothing is accepted.
        ''' </summary>
        Public Property UniqueSerialNumber As String
            Get
                Return _UniqueSerialNumber
            End Get
            Set(value As String)
                _UniqueSerialNumber = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' One item line of the receipt. String fields start as Nothing, not empty. The Integer codes
    ''' GoodType, PaymentType and ItemLabelType start at 0 and get no range check here.
    ''' </summary>
    Public Class ReceiptLine
        Private _Code As String
        Private _Name As String
        ''' <summary>
        ''' Kept apart from _Name. Nothing here falls back to Name when PrintName is Nothing.
        ''' </summary>
        Private _PrintName As String
        ''' <summary>
        ''' Quantity and Price are Double, so products carry binary error: 3 × 1.1 gives
        ''' 3.3000000000000003. Round before comparing or totalling.
        ''' </summary>
        Private _Quantity As Double
        ''' <summary>
        ''' No line amount is stored or computed here. Anyone who multiplies Quantity by Price gets
        ''' the Double rounding described above.
        ''' </summary>
        Private _Price As Double
        ''' <summary>
        ''' A free-form string with no lookup or check against a set of known codes.
        ''' </summary>
        Private _VATCode As String
        Private _ItemDescription As String
        ''' <summary>
        ''' Stored independently of VATCode, and nothing here checks that the two agree.
        ''' </summary>
        Private _VATValue As Double
        ''' <summary>
        ''' Because these are plain Integers, any value is accepted, including negatives. 0 is both
        ''' the default and a possible real code.
        ''' </summary>
        Private _GoodType As Integer
        Private _PaymentType As Integer
        Private _ItemLabelType As Integer
        Private _ItemGTIN As String
        Private _ItemIdentifier As String
        Private _ItemSerial As String
        Private _ItemPrefix As String
        ''' <summary>
        ''' Stored beside the item fields without affecting them. A line with IsText set to True can
        ''' still carry a non-zero Quantity, Price or VATValue.
        ''' </summary>
        Private _IsText As Boolean

        Public Property Code As String
            Get
                Return _Code
            End Get
            Set(value As String)
                _Code = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public Property PrintName As String
            Get
                Return _PrintName
            End Get
            Set(value As String)
                _PrintName = value
            End Set
        End Property

        ''' <summary>
        ''' Negative, zero, NaN and infinite quantities are all stored as given.
        ''' </summary>
        Public Property Quantity As Double
            Get
                Return _Quantity
            End Get
            Set(value As Double)
                _Quantity = value
            End Set
        End Property

        Public Property Price As Double
            Get
                Return _Price
            End Get
            Set(value As Double)
                _Price = value
            End Set
        End Property

        Public Property VATCode As String
            Get
                Return _VATCode
            End Get
            Set(value As String)
                _VATCode = value
            End Set
        End Property

        Public Property ItemDescription As String
            Get
                Return _ItemDescription
            End Get
            Set(value As String)
                _ItemDescription = value
            End Set
        End Property

        ''' <summary>
        ''' The setter does not round, so the value keeps whatever binary error it was computed
        ''' with.
        ''' </summary>
        Public Property VATValue As Double
            Get
                Return _VATValue
            End Get
            Set(value As Double)
                _VATValue = value
            End Set
        End Property

        Public Property GoodType As Integer
            Get
                Return _GoodType
            End Get
            Set(value As Integer)
                _GoodType = value
            End Set
        End Property

        Public Property PaymentType As Integer
            Get
                Return _PaymentType
            End Get
            Set(value As Integer)
                _PaymentType = value
            End Set
        End Property
        Public Property ItemLabelType As Integer
            Get
                Return _ItemLabelType
            End Get
            Set(value As Integer)
                _ItemLabelType = value
            End Set
        End Property
        ''' <summary>
        ''' Because it is a String, leading zeros are kept. No length or check-digit validation
        ''' happens here.
        ''' </summary>
        Public Property ItemGTIN As String
            Get
                Return _ItemGTIN
            End Get
            Set(value As String)
                _ItemGTIN = value
            End Set
        End Property

        Public Property ItemIdentifier As String
            Get
                Return _ItemIdentifier
            End Get
            Set(value As String)
                _ItemIdentifier = value
            End Set
        End Property

        ''' <summary>
        ''' Stored independently of ItemIdentifier and ItemPrefix. Nothing here combines the three
        ''' or checks them against one another.
        ''' </summary>
        Public Property ItemSerial As String
            Get
                Return _ItemSerial
            End Get
            Set(value As String)
                _ItemSerial = value
            End Set
        End Property

        Public Property ItemPrefix As String
            Get
                Return _ItemPrefix
            End Get
            Set(value As String)
                _ItemPrefix = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False, so a new ReceiptLine counts as an item line until this is set.
        ''' </summary>
        Public Property IsText As Boolean
            Get
                Return _IsText
            End Get
            Set(value As Boolean)
                _IsText = value
            End Set
        End Property
    End Class

End Namespace
