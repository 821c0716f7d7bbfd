' Exposes configuration settings as typed properties on the partial Configuration class. Most
' getters read a value through GetFromDataset, convert it, and fall back to the item's Default
' when the read or conversion throws; setters write the value back as text through
' SaveIntoDataset. Several getters override what is stored. Lot, derived from WorkMethod,
' suppresses CompleteRevision, NegativeQtty and PrintLot, while isRegulation18 constrains
' FPPrintSource and PrintZeroPayment. SelectedUserID depends on the setup-mode state, and the
' precision block turns QttyFormat and PriceFormat into decimal counts, format strings and Crystal
' Reports rounding steps; that block is compiled only outside server builds.
#If Not pda And Not server Then
Imports CrystalDecisions.Shared
#End If
Imports Telbebex.Common

Namespace Setup
    Partial Public Class Configuration

#Region "Public Properties"

        ''' <summary>
        ''' Enum settings here share one pattern: the getter converts the stored value and returns
        ''' the item's Default on any exception (missing entry, unparsable text, failed cast), so
        ''' reads never surface an error. The setter writes the numeric code as text.
        ''' </summary>
        Public Property RevisionPaymentType() As TRevisionPaymentType
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.RevisionPaymentType), TRevisionPaymentType)
                Catch ex As Exception
                    ' The Default is converted to Byte and widened back to the enum implicitly; a
                    ' Default outside 0..255 would throw from inside this Catch.
                    Return CByte(cfgItem.RevisionPaymentType.Default)
                End Try
            End Get

            Set
                ' CByte raises OverflowException for codes outside 0..255, so only enum values in
                ' that range can be saved through setters written this way.
                SaveIntoDataset(cfgItem.RevisionPaymentType, CByte(value).ToString())
            End Set
        End Property

        ''' <summary>
        ''' Boolean settings are saved as CInt(value), so True is stored as "-1" and False as "0";
        ''' CBool on reading treats any non-zero number as True.
        ''' </summary>
        Public Property QuickInvoice As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.QuickInvoice))
                Catch ex As Exception
                    Return CBool(cfgItem.QuickInvoice.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.QuickInvoice, CInt(value).ToString())
            End Set
        End Property
#End Region

#Region "Products"

        Public Property TransferPriceOut() As TTransferPrice
            Get
                Try
                    Dim transferPrice As Integer = CInt(GetFromDataset(cfgItem.TransferPriceOut))

                    ' A negative stored code is replaced by 1 rather than by the Default, e.g. a
                    ' stored "-3" reads as code 1; zero and positive codes pass through unchanged.
                    Return CType(If(transferPrice >= 0, transferPrice, 1), TTransferPrice)
                Catch ex As Exception
                    ' Only a missing or unparsable value reaches the Default here, since negatives
                    ' were already handled above.
                    Return CByte(cfgItem.TransferPriceOut.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.TransferPriceOut, CByte(value).ToString())
            End Set
        End Property

        Public Property WriteOffByPriceOut As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.WriteOffByPriceOut))
                Catch ex As Exception
                    Return CBool(cfgItem.WriteOffByPriceOut.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.WriteOffByPriceOut, CInt(value).ToString())
            End Set
        End Property
#End Region

#Region "Payment"

        Public Property DiscountCalculation As TDiscountMethod
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.DiscountCalculation), TDiscountMethod)
                Catch ex As Exception
                    Return CByte(cfgItem.DiscountCalculation.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.DiscountCalculation, CByte(value).ToString())
            End Set
        End Property

        Public Property MixedPayment As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.MixedPayment))
                Catch ex As Exception
                    Return CBool(cfgItem.MixedPayment.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.MixedPayment, CInt(value).ToString())
            End Set
        End Property
#End Region

#Region "Print"

        Public Property CompleteRevision As Boolean
            Get
                Try
                    ' In lot mode (WorkMethod code 2 or higher) complete revision is forced off
                    ' whatever is stored; the setter still saves the value, so it takes effect
                    ' again if the work method drops below 2.
                    If Lot Then
                        Return False
                    End If
                    Return CBool(GetFromDataset(cfgItem.CompleteRevision))
                Catch ex As Exception
                    Return CBool(cfgItem.CompleteRevision.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.CompleteRevision, CInt(value).ToString())
            End Set
        End Property

        Public Property StandartPrint As TStandartPrint
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.StandartPrint), TStandartPrint)
                Catch ex As Exception
                    Return CByte(cfgItem.StandartPrint.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.StandartPrint, CByte(value).ToString())
            End Set
        End Property

        Public Property PrintPreview As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.PrintPreview))
                Catch ex As Exception
                    Return CBool(cfgItem.PrintPreview.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.PrintPreview, CInt(value).ToString())
            End Set
        End Property


        Public Property FPPrintSource As TPrintReceiptSource
            Get
                Try
                    ' The raw integer is assigned to the enum without a range check, so any stored
                    ' number is accepted at this point.
                    Dim pSource As TPrintReceiptSource = CInt(GetFromDataset(cfgItem.FPPrintSource))

                    ' Under isRegulation18 only DeviceManager and Smart are permitted; any other
                    ' stored source is reported as DeviceManager, while the stored value itself is
                    ' left as it is.
                    If isRegulation18 Then
                        Select Case pSource
                            Case TPrintReceiptSource.DeviceManager, TPrintReceiptSource.Smart
                                Return pSource

                            Case Else
                                Return TPrintReceiptSource.DeviceManager
                        End Select
                    End If

                    Return pSource

                Catch ex As Exception
                    ' The fallback also honours isRegulation18, so a failed read under that flag
                    ' yields DeviceManager instead of the configured Default.
                    If isRegulation18 Then
                        Return TPrintReceiptSource.DeviceManager
                    Else
                        Return CInt(cfgItem.FPPrintSource.Default)
                    End If
                End Try
            End Get

            Set
                ' The setter applies no isRegulation18 restriction; a disallowed source can be
                ' saved and is only corrected when read.
                SaveIntoDataset(cfgItem.FPPrintSource, CInt(value).ToString())
            End Set
        End Property


        Public Property SmartPrinterAddress As String
            Get
                Try
                    Dim res As String = GetFromDataset(cfgItem.SmartPrinterAddress)

                    ' An empty string is treated like a missing entry, so clearing the address
                    ' makes reads return the Default rather than an empty value.
                    If String.IsNullOrEmpty(res) Then
                        res = CStr(cfgItem.SmartPrinterAddress.Default)
                    End If

                    Return res
                Catch ex As Exception
                    Return CStr(cfgItem.SmartPrinterAddress.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.SmartPrinterAddress, value)
            End Set
        End Property

        Public ReadOnly Property PrintToFP As Boolean
            Get
                ' Reads the already corrected FPPrintSource, so the isRegulation18 override also
                ' decides this result; any source code above zero counts as printing to the fiscal
                ' device.
                Return CInt(FPPrintSource) > 0
            End Get
        End Property

        Public Property ClientDisplayInfo As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.ClientDisplayInfo))
                Catch ex As Exception
                    Return CBool(cfgItem.ClientDisplayInfo.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.ClientDisplayInfo, CInt(value).ToString())
            End Set
        End Property

        Public Property PrintZeroPayment As Boolean
            Get
                Try
                    ' isRegulation18 forces False in both the normal and the fallback path, and
                    ' AndAlso skips the dataset read entirely when the flag is set.
                    Return (Not isRegulation18) AndAlso CBool(GetFromDataset(cfgItem.PrintZeroPayment))

                Catch ex As Exception
                    Return (Not isRegulation18) AndAlso CBool(cfgItem.PrintZeroPayment.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.PrintZeroPayment, CInt(value).ToString())
            End Set
        End Property

        Public Property PrintLot As Boolean
            Get
                Try
                    ' Unlike its neighbours, this setting goes through GetNode and SaveNode
                    ' instead of the dataset, and only InvalidCastException is caught, so other
                    ' failures from GetNode reach the caller. Outside lot mode it is always False.
                    If Lot Then
                        Return CBool(GetNode(cfgItem.PrintLot))
                    End If
                    Return False
                Catch ex As InvalidCastException
                    Return False
                End Try
            End Get
            Set(value As Boolean)
                ' CStr of a Boolean writes "True" or "False", not the "-1"/"0" form used by the
                ' dataset-backed flags; CBool accepts both forms on reading.
                SaveNode(cfgItem.PrintLot, CStr(value))
            End Set
        End Property

        Public Property DocumentsCopies As TDocumentCopies
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.DocumentsCopies), TDocumentCopies)
                Catch ex As Exception
                    Return CByte(cfgItem.DocumentsCopies.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.DocumentsCopies, CByte(value).ToString())
            End Set
        End Property

        Public Property DocStyle As CommonModule.TDocStyles
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.DocStyle), CommonModule.TDocStyles)
                Catch ex As Exception
                    Return CByte(cfgItem.DocStyle.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.DocStyle, CByte(value).ToString())
            End Set
        End Property

#End Region

#Region "WorkMethod"

        Public Property WorkMethod As TWorkMethod
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.WorkMethod), TWorkMethod)
                Catch ex As Exception
                    ' Here the Default is cast with CType directly instead of going through CByte.
                    Return CType(cfgItem.WorkMethod.Default, TWorkMethod)
                End Try
            End Get
            Set
                ' Stored through CInt, so unlike the Byte-based enum setters this one is not
                ' limited to codes 0..255.
                SaveIntoDataset(cfgItem.WorkMethod, CInt(value).ToString())
            End Set
        End Property

        Public ReadOnly Property Lot As Boolean
            Get
                ' Has no stored entry of its own. Work method codes 0 and 1 mean non-lot, and 2 or
                ' above mean lot; CompleteRevision, NegativeQtty and PrintLot all depend on this.
                Return CInt(WorkMethod) >= 2
            End Get
        End Property

        Public Property NegativeQtty As Boolean
            Get
                Try
                    ' Negative quantities are never allowed in lot mode, independent of the saved
                    ' flag.
                    If Lot Then
                        Return False
                    End If
                    Return CBool(GetFromDataset(cfgItem.NegativeQtty))
                Catch ex As Exception
                    Return CBool(cfgItem.NegativeQtty.Default)
                End Try
            End Get
            Set
                SaveIntoDataset(cfgItem.NegativeQtty, CInt(value).ToString())
            End Set
        End Property

        Public Property AutoProduceMode As Integer
            Get
                Try
                    ' No range is applied on either side; any integer is stored and returned as it
                    ' is.
                    Return CInt(GetFromDataset(cfgItem.AutoProduce))
                Catch ex As Exception
                    Return CInt(cfgItem.AutoProduce.Default)
                End Try
            End Get
            Set(value As Integer)
                SaveIntoDataset(cfgItem.AutoProduce, value.ToString())
            End Set
        End Property
#End Region

#Region "VAT and OSS"

        Public Property VATPrice As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.VATPrice))
                Catch ex As Exception
                    Return CBool(cfgItem.VATPrice.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.VATPrice, CInt(value).ToString())
            End Set
        End Property

        Public Property VATPercent As Integer
            Get
                Try
                    Return CInt(GetFromDataset(cfgItem.VATPercent))
                Catch ex As Exception
                    Return CInt(cfgItem.VATPercent.Default)
                End Try
            End Get

            Set
                ' Input is clamped before saving, e.g. 25 is saved as 22 and -5 as -1. The getter
                ' does not clamp, so a value written by other means is returned as stored.
                If Value < -1 Then Value = -1
                If Value > 22 Then Value = 22
                SaveIntoDataset(cfgItem.VATPercent, Value.ToString())
            End Set
        End Property

        Public Property VATRegistration As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.VATRegistration))
                Catch ex As Exception
                    Return CBool(cfgItem.VATRegistration.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.VATRegistration, CInt(value).ToString())
            End Set
        End Property

        Public Property OSSRegistration As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.OSSRegistration))
                Catch ex As Exception
                    Return CBool(cfgItem.OSSRegistration.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.OSSRegistration, CInt(value).ToString())
            End Set
        End Property

#End Region

#Region "Partners"

        Public Property DocsByObjects As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.DocsByObjects))
                Catch ex As Exception
                    Return CBool(cfgItem.DocsByObjects.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.DocsByObjects, CInt(value).ToString())
            End Set
        End Property

#End Region

#Region "Form"

        Public Property InnerFormat As TNumericPrecision
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.InnerFormat), TNumericPrecision)
                Catch ex As Exception
                    Return CByte(cfgItem.InnerFormat.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.InnerFormat, CByte(value).ToString())
            End Set
        End Property
#End Region

#Region "Products-Select form"

        Public Property AdditionalColumns() As TAdditionalColumns
            Get
                Try
                    Dim res As TAdditionalColumns = CInt(GetFromDataset(cfgItem.AdditionalColumns))

                    ' Stored codes 1 through 7 are expanded into flag combinations that all
                    ' include Note, e.g. a stored 5 becomes Code Or Catalog Or Note. Every other
                    ' stored number, including 0, is used directly as a flag set.
                    Select Case res
                        Case 1
                            res = TAdditionalColumns.Code Or TAdditionalColumns.Note

                        Case 2
                            res = TAdditionalColumns.Barcode Or TAdditionalColumns.Note

                        Case 3
                            res = TAdditionalColumns.Catalog Or TAdditionalColumns.Note

                        Case 4
                            res = TAdditionalColumns.Code Or TAdditionalColumns.Barcode Or TAdditionalColumns.Note

                        Case 5
                            res = TAdditionalColumns.Code Or TAdditionalColumns.Catalog Or TAdditionalColumns.Note

                        Case 6
                            res = TAdditionalColumns.Barcode Or TAdditionalColumns.Catalog Or TAdditionalColumns.Note

                        Case 7
                            res = TAdditionalColumns.Code Or TAdditionalColumns.Barcode Or TAdditionalColumns.Catalog Or TAdditionalColumns.Note
                    End Select

                    ' When HideQuantityInGoods is on, a StoreQuantity flag is removed from the
                    ' result by subtracting 256 from the numeric value. The stored setting keeps
                    ' the flag, so turning HideQuantityInGoods off shows the column again.
                    If HideQuantityInGoods AndAlso (res And TAdditionalColumns.StoreQuantity) <> 0 Then
                        Return CInt(res) - 256
                    End If

                    Return CType(res, TAdditionalColumns)
                Catch ex As Exception
                    Return CInt(cfgItem.AdditionalColumns.Default)
                End Try
            End Get

            Set
                ' Saves the combined flag value, so once a remapped code 1..7 has been read and
                ' written back, it is stored in its expanded form.
                SaveIntoDataset(cfgItem.AdditionalColumns, CInt(value).ToString())
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Uses the same storage as AdditionalColumns but has no code remapping or quantity hiding.
        ''' </summary>
        Public Property PartnersFormAdditionalColumns As TAdditionalColumns
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.PartnersFormAdditionalColumns), TAdditionalColumns)
                Catch ex As Exception
                    Return CInt(cfgItem.PartnersFormAdditionalColumns.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.PartnersFormAdditionalColumns, CInt(value).ToString())
            End Set
        End Property

        Public Property GoodsFormAdditionalColumns As TAdditionalColumns
            Get
                Try
                    Return CType(GetFromDataset(cfgItem.GoodsFormAdditionalColumns), TAdditionalColumns)
                Catch ex As Exception
                    Return CInt(cfgItem.GoodsFormAdditionalColumns.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.GoodsFormAdditionalColumns, CInt(value).ToString())
            End Set
        End Property

        Public Property DropConfirmation As Integer
            Get
                Try
                    Return CInt(GetFromDataset(cfgItem.DropConfirmation))
                Catch ex As Exception
                    Return CInt(cfgItem.DropConfirmation.Default)
                End Try
            End Get

            Set
                ' Clamped to 0..2 before saving, e.g. 5 is saved as 2 and -1 as 0; the getter
                ' returns whatever is stored.
                If Value < 0 Then Value = 0
                If Value > 2 Then Value = 2
                SaveIntoDataset(cfgItem.DropConfirmation, Value.ToString())
            End Set
        End Property

#Region "Security"


        ''' <summary>
        ''' Shares m_setupMode and m_selectedUserID with SetupMode. Outside setup mode every read
        ''' first overwrites the field with ActiveUserID, so the result always mirrors the active
        ''' user.
        ''' </summary>
        Public Property SelectedUserID As Integer
            Get
                If Not m_setupMode Then
                    m_selectedUserID = ActiveUserID
                End If

                Return m_selectedUserID
            End Get
            Set
                If Not m_setupMode Then
                    ' Outside setup mode the assigned value is discarded and ActiveUserID is kept
                    ' instead. SetupMode must therefore be True before this is assigned, or the
                    ' choice is lost.
                    value = ActiveUserID
                End If

                m_selectedUserID = value
            End Set
        End Property


        Public Property SetupMode As Boolean
            Get
                Return m_setupMode
            End Get
            Set(value As Boolean)
                m_setupMode = value

                ' Leaving setup mode resets the selection to ActiveUserID at once, so a user
                ' picked during setup does not carry over.
                If Not m_setupMode Then
                    m_selectedUserID = ActiveUserID
                End If
            End Set
        End Property

#End Region

#Region "NumericPrecision"


#If server = False Then
        Public ReadOnly Property DecimalPlacesQuantity As Integer
            Get
                ' A stored precision code of 0 means three decimals for quantities; any other code
                ' n means n - 1 decimals, e.g. code 4 gives 3 and code 1 gives 0.
                Return If(CByte(QttyFormat) = 0, 3, CByte(QttyFormat) - 1)
            End Get
        End Property

        Public ReadOnly Property DecimalPlacesPrice As Integer
            Get
                ' Uses the same rule as for quantities, but code 0 gives two decimals for prices,
                ' e.g. code 3 gives 2.
                Return If(CByte(PriceFormat) = 0, 2, CByte(PriceFormat) - 1)
            End Get
        End Property

        Public ReadOnly Property StringFormatQuantity As String
            Get
                ' Builds a .NET custom numeric format with a fixed number of zeros after the
                ' point, following DecimalPlacesQuantity, e.g. code 0 gives "0.000" and code 3
                ' gives "0.00".
                Return If(CByte(QttyFormat) = 0, "0." + StrDup(3, "0"), "0." + StrDup(CByte(QttyFormat) - 1, "0"))
            End Get
        End Property

        Public ReadOnly Property StringFormatPrice As String
            Get
                ' Price counterpart of the quantity format, e.g. code 0 gives "0.00" and code 5
                ' gives "0.0000".
                Return If(CByte(PriceFormat) = 0, "0." + StrDup(2, "0"), "0." + StrDup(CByte(PriceFormat) - 1, "0"))
            End Get
        End Property

        Public ReadOnly Property StringFormatDocument As String
            Get
                ' The standard "D10" format pads integers to ten digits with leading zeros, e.g.
                ' 42 formats as "0000000042".
                Return "D10"
            End Get
        End Property

        Public ReadOnly Property CrystalFormatQuantity As Short
            Get
                ' Gives the same count as DecimalPlacesQuantity, returned as Short for report
                ' field formatting.
                Return If(CByte(QttyFormat) = 0, 3, CByte(QttyFormat) - 1)
            End Get
        End Property

        Public ReadOnly Property CrystalFormatPrice As Short
            Get
                Return If(CByte(PriceFormat) = 0, 2, CByte(PriceFormat) - 1)
            End Get
        End Property

        Public ReadOnly Property CrystalRoundingQuantity As RoundingFormat
            Get
                ' Maps the quantity precision to a Crystal Reports rounding step. Standard and any
                ' unlisted value round to thousandths, matching the three places used for code 0.
                Select Case QttyFormat
                    Case TNumericPrecision.Standard
                        Return RoundingFormat.RoundToThousandth
                    Case TNumericPrecision.NoDigits
                        Return RoundingFormat.RoundToUnit
                    Case TNumericPrecision.OneDigit
                        Return RoundingFormat.RoundToTenth
                    Case TNumericPrecision.TwoDigits
                        Return RoundingFormat.RoundToHundredth
                    Case TNumericPrecision.ThreeDigits
                        Return RoundingFormat.RoundToThousandth
                    Case TNumericPrecision.FourDigits
                        Return RoundingFormat.RoundToTenThousandth
                    Case TNumericPrecision.FiveDigits
                        Return RoundingFormat.RoundToHundredThousandth
                    Case TNumericPrecision.SixDigits
                        Return RoundingFormat.RoundToMillionth

                    Case Else
                        Return RoundingFormat.RoundToThousandth
                End Select
            End Get
        End Property

        Public ReadOnly Property CrystalRoundingPrice As RoundingFormat
            Get
                ' Prices round to hundredths for Standard and unlisted values, matching the two
                ' places used for price code 0.
                Select Case PriceFormat
                    Case TNumericPrecision.Standard
                        Return RoundingFormat.RoundToHundredth
                    Case TNumericPrecision.NoDigits
                        Return RoundingFormat.RoundToUnit
                    Case TNumericPrecision.OneDigit
                        Return RoundingFormat.RoundToTenth
                    Case TNumericPrecision.TwoDigits
                        Return RoundingFormat.RoundToHundredth
                    Case TNumericPrecision.ThreeDigits
                        Return RoundingFormat.RoundToThousandth
                    Case TNumericPrecision.FourDigits
                        Return RoundingFormat.RoundToTenThousandth
                    Case TNumericPrecision.FiveDigits
                        Return RoundingFormat.RoundToHundredThousandth
                    Case TNumericPrecision.SixDigits
                        Return RoundingFormat.RoundToMillionth
                    Case Else
                        Return RoundingFormat.RoundToHundredth
                End Select
            End Get
        End Property

        Public ReadOnly Property VAT As Double
            Get
                ' VATPercent holds a whole percentage, so 20 becomes 0.2 and a stored -1 becomes
                ' -0.01.
                Return VATPercent / 100
            End Get
        End Property
#End If

#Region "Price Rule"

        Public Property PriceRulesActive As Boolean
            Get
                Try
                    ' Uses the same Boolean scheme as the other flags: a non-zero stored number
                    ' reads as True, and a failed read returns the Default.
                    Return CBool(GetFromDataset(cfgItem.PriceRulesActive))
                Catch ex As Exception
                    Return CBool(cfgItem.PriceRulesActive.Default)
                End Try
            End Get

            Set
                SaveIntoDataset(cfgItem.PriceRulesActive, CInt(value).ToString())
            End Set
        End Property

#End Region

#End Region

    End Class
End Namespace
