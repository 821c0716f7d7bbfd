' Holds the data for one cash receipt: one amount per payment kind, a total, a device number, a
' command, a single-payment flag and a list of receipt lines. All of it is set from outside the
' class, and Clear empties only that list.
Namespace WarehousePro
Public Class CashReceipt

    ''' <summary>
    ''' Unset Double fields start at 0, so any payment kind that is never assigned reads as zero.
    ''' </summary>
    Private m_paidCash As Double
    Private m_paidBank As Double

    ''' <summary>
    ''' Each payment kind is stored on its own, and nothing in this class sums them or checks them
    ''' against m_total.
    ''' </summary>
    Private m_paidCard As Double
    Private m_paidVoucher As Double
    Private m_paidElectronicPoints As Double
    Private m_paidOther1 As Double
    Private m_paidOther2 As Double
    Private m_paidOther3 As Double
    Private m_paidOther4 As Double
    Private m_paidAdvanced As Double
    ''' <summary>
    ''' The total is stored separately rather than computed, so changing any Paid property leaves it
    ''' unchanged.
    ''' </summary>
    Private m_total As Double
    ''' <summary>
    ''' Starts as "0" rather than Nothing, so DeviceNo returns "0" until a caller sets it. The
    ''' setter accepts any string, including Nothing.
    ''' </summary>
    Private _deviceNo As String = "0"
    ''' <summary>
    ''' Holds the default value of FPCommands until Command is assigned.
    ''' </summary>
    Private _command As FPCommands
    ''' <summary>
    ''' Created along with the object and never reassigned, so ReceiptLines never returns Nothing.
    ''' </summary>
    Private _receiptLines As List(Of ReceiptLine) = New List(Of ReceiptLine)
    ''' <summary>
    ''' Defaults to False, and nothing here ties this flag to how many Paid amounts are non-zero.
    ''' </summary>
    Private m_isSinglePayment As Boolean

    Public Property PaidCash() As Double
        Get
            Return m_paidCash
        End Get
        Set(value As Double)
            m_paidCash = value
        End Set
    End Property
    Public Property PaidBank() As Double
        Get
            Return m_paidBank
        End Get
        Set(value As Double)
            m_paidBank = value
        End Set
    End Property
    Public Property PaidCard() As Double
        Get
            Return m_paidCard
        End Get
        Set(value As Double)
            m_paidCard = value
        End Set
    End Property
    Public Property PaidVoucher() As Double
        Get
            Return m_paidVoucher
        End Get
        Set(value As Double)
            m_paidVoucher = value
        End Set
    End Property
    Public Property PaidElectronicPoints() As Double
        Get
            Return m_paidElectronicPoints
        End Get
        Set(value As Double)
            m_paidElectronicPoints = value
        End Set
    End Property
    Public Property PaidOther1() As Double
        Get
            Return m_paidOther1
        End Get
        Set(value As Double)
            m_paidOther1 = value
        End Set
    End Property
    Public Property PaidOther2() As Double
        Get
            Return m_paidOther2
        End Get
        Set(value As Double)
            m_paidOther2 = value
        End Set
    End Property
    Public Property PaidOther3() As Double
        Get
            Return m_paidOther3
        End Get
        Set(value As Double)
            m_paidOther3 = value
        End Set
    End Property
    Public Property PaidOther4() As Double
        Get
            Return m_paidOther4
        End Get
        Set(value As Double)
            m_paidOther4 = value
        End Set
    End Property
    Public Property PaidAdvanced() As Double
        Get
            Return m_paidAdvanced
        End Get
        Set(value As Double)
            m_paidAdvanced = value
        End Set
    End Property
    Public Property Total() As Double
        Get
            Return m_total
        End Get
        Set(value As Double)
            m_total = value
        End Set
    End Property
    Public Property DeviceNo() As String
        Get
            Return _deviceNo
        End Get
        Set(value As String)
            _deviceNo = value
        End Set
    End Property
    Public Property Command() As FPCommands
        Get
            Return _command
        End Get
        Set(value As FPCommands)
            _command = value
        End Set
    End Property
    ''' <summary>
    ''' ReadOnly only stops callers from replacing the list. They still add and remove lines through
    ''' this same instance, which Clear empties.
    ''' </summary>
    Public ReadOnly Property ReceiptLines() As List(Of ReceiptLine)
        Get
            Return _receiptLines
        End Get
    End Property
    Public Property IsSinglePayment As Boolean
        Get
            Return m_isSinglePayment
        End Get
        Set(value As Boolean)
            m_isSinglePayment = value
        End Set
    End Property

    ''' <summary>
    ''' Empties only the receipt lines. Payments, total, device number, command and the
    ''' single-payment flag keep their values, so reusing this object for a new receipt means
    ''' resetting those separately.
    ''' </summary>
    Public Sub Clear()
        _receiptLines.Clear()
    End Sub
End Class
End Namespace
