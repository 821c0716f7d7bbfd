' Holds application settings as typed properties on the partial Configuration class, each one
' keyed by a member of cfgItem. Settings are stored in one of two ways. Some go through GetNode
' and SaveNode, and the rest go through GetFromDataset and SaveIntoDataset. Getters turn the
' stored text back into the property's type, and when that conversion fails they return either a
' fixed fallback or the entry's Default. Setters turn the value into text before saving it, and no
' property caches a value, so each access goes back to the store.
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Serialization

Namespace Setup
    Partial Public Class Configuration

        ''' <summary>
        ''' Plain string settings like this pass text through unchanged in both directions, with no
        ''' default or validation applied here, so callers see exactly what GetNode returns.
        ''' </summary>
        Public Property ServerName() As String
            Get
                Return GetNode(cfgItem.ServerName)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.ServerName, value)
            End Set
        End Property

        Public Property ReplicationServerName() As String
            Get
                Return GetNode(cfgItem.ReplicationServerName)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.ReplicationServerName, value)
            End Set
        End Property

        Public Property DatabaseName() As String
            Get
                Return GetNode(cfgItem.DatabaseName)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.DatabaseName, value)
            End Set
        End Property

        Public Property DatabasePath() As String
            Get
                Return GetNode(cfgItem.DatabasePath)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.DatabasePath, value)
            End Set
        End Property

        Public Property DatabaseType() As TDBAccessType
            Get
                ' The stored text is converted to Byte and then implicitly to TDBAccessType. There
                ' is no handler here, so empty or non-numeric text raises InvalidCastException to
                ' the caller.
                Return CByte(GetNode(cfgItem.DatabaseType))
            End Get
            Set(ByVal value As TDBAccessType)
                ' Saved as the enum's numeric value so that the CByte read above can parse it
                ' back.
                SaveNode(cfgItem.DatabaseType, CByte(value))
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return GetNode(cfgItem.UserName)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.UserName, value)
            End Set
        End Property

        Public Property UserPassword() As String
            Get
                Return GetNode(cfgItem.UserPassword)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.UserPassword, value)
            End Set
        End Property

        Public Property SMTPServer() As String
            Get
                Return GetNode(cfgItem.SMTPServer)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.SMTPServer, value)
            End Set
        End Property

        Public Property Skin() As String
            Get
                Return GetNode(cfgItem.Skin)
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.Skin, value)
            End Set
        End Property

        Public Property Language() As TLanguage
            Get
                Try
                    ' An empty or non-numeric node makes CByte throw InvalidCastException, which
                    ' maps to language 0. A number above 255 raises OverflowException instead, and
                    ' this handler does not catch that.
                    Return CByte(GetNode(cfgItem.Language))
                Catch e As InvalidCastException
                    Return 0
                End Try
            End Get
            Set(ByVal value As TLanguage)
                SaveNode(cfgItem.Language, CByte(value))
            End Set
        End Property

        Public Property Country() As TCountry
            Get
                Try
                    ' Read as Integer rather than Byte, so codes above 255 round-trip. Empty text
                    ' fails the cast and yields 0.
                    Return CInt(GetNode(cfgItem.Country))
                Catch e As InvalidCastException
                    Return 0
                End Try
            End Get
            Set(ByVal value As TCountry)
                ' CStr on an enum yields its underlying number, so a country with value 3 is saved
                ' as "3", which the CInt read parses back.
                SaveNode(cfgItem.Country, CStr(value))
            End Set
        End Property

        Public Property PrintController() As String
            Get
                Try
                    ' Returns the node text unchanged. The empty-string fallback applies only if
                    ' GetNode itself raises InvalidCastException.
                    Return GetNode(cfgItem.PrintController)
                Catch e As InvalidCastException
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.PrintController, value)
            End Set
        End Property

        Public Property UseTransactions() As Boolean
            Get
                Try
                    ' CBool accepts the "True"/"False" text the setter writes, and also numeric
                    ' text where zero means False. An empty node throws InvalidCastException, so
                    ' the setting defaults to True.
                    Return CBool(GetNode(cfgItem.UseTransactions))
                Catch e As InvalidCastException
                    Return True
                End Try
            End Get
            Set(ByVal value As Boolean)
                ' CStr(True) gives "True", the form the CBool read expects.
                SaveNode(cfgItem.UseTransactions, CStr(value))
            End Set
        End Property

        Public Property UseThreading() As Boolean
            Get
                Try
                    ' Uses the same parsing and the same True fallback as UseTransactions.
                    Return CBool(GetNode(cfgItem.UseThreading))
                Catch e As InvalidCastException
                    Return True
                End Try
            End Get
            Set(ByVal value As Boolean)
                SaveNode(cfgItem.UseThreading, CStr(value))
            End Set
        End Property

        Public Property SQLLog() As Boolean
            Get
                Try
                    Return CBool(GetNode(cfgItem.SQLLog))
                Catch e As InvalidCastException
                    Return True
                End Try
            End Get
            Set(ByVal value As Boolean)
                SaveNode(cfgItem.SQLLog, CStr(value))
            End Set
        End Property

        Public Property HideDocumentFooter() As Boolean
            Get
                Try
                    ' Here too, an unreadable value means the footer is hidden, because the
                    ' fallback is True.
                    Return CBool(GetNode(cfgItem.HideDocumentFooter))
                Catch e As InvalidCastException
                    Return True
                End Try
            End Get
            Set(ByVal value As Boolean)
                SaveNode(cfgItem.HideDocumentFooter, CStr(value))
            End Set
        End Property

        ''' <summary>
        ''' Read-only. These values come from their own nodes and cannot be changed through this
        ''' class.
        ''' </summary>
        Public ReadOnly Property DefaultUserName() As String
            Get
                Return GetNode(cfgItem.DefaultUserName)
            End Get
        End Property

        Public ReadOnly Property DefaultUserPassword() As String
            Get
                Return GetNode(cfgItem.DefaultUserPassword)
            End Get
        End Property

        Public ReadOnly Property DefaultDatabaseName() As String
            Get
                Return GetNode(cfgItem.DefaultDatabaseName)
            End Get
        End Property

        Public ReadOnly Property DefaultDocsByObjects() As String
            Get
                ' Returns the cfgItem entry's built-in Default directly rather than a stored node,
                ' so anything saved for DocsByObjects is ignored here.
                Return cfgItem.DocsByObjects.Default
            End Get
        End Property

        Public ReadOnly Property ApplicationPath() As String
            Get
                ' GetEntryAssembly is Nothing when there is no managed entry point, for example
                ' when an unmanaged host loads the code. In that case StartupPath is skipped and
                ' the install path is looked up in the registry.
                If Assembly.GetEntryAssembly() IsNot Nothing Then
                    Return Application.StartupPath
                Else
                    Try
                        Dim DefaultBinPath As String = "C:\"
                        ' GetValue returns "C:\" when the value is absent. If the key itself is
                        ' missing, OpenSubKey returns Nothing and the call throws, which the catch
                        ' turns into the same "C:\".
                        Return Registry.LocalMachine.OpenSubKey("Software\Telbebex\Warehouse Pro").GetValue("Install Bin Path", DefaultBinPath).ToString()
                    Catch ex As Exception
                        Return "C:\"
                    End Try
                End If
            End Get
        End Property

        Public Property LastCheckDate() As Date
            Get
                Try
                    ' The first read of an empty or blank node seeds it with today's short date,
                    ' so later reads return that stored date instead of a moving Now.
                    If GetNode(cfgItem.LastCheckDate).Trim = String.Empty Then
                        SaveNode(cfgItem.LastCheckDate, DateTime.Now.ToShortDateString)
                    End If
                    ' ToShortDateString and CDate both use the current culture, so the text parses
                    ' back as long as the culture is unchanged. Text that no longer parses falls
                    ' back to Now and is not rewritten.
                    Return CDate(GetNode(cfgItem.LastCheckDate))
                Catch ex As InvalidCastException
                    Return DateTime.Now
                End Try
            End Get
            Set(ByVal value As Date)
                ' Only the date part is kept, so the time of day is lost on save.
                SaveNode(cfgItem.LastCheckDate, value.ToShortDateString)
            End Set
        End Property

        Public Property InfoServiceCounter() As Integer
            Get
                Try
                    ' There is no Trim here, unlike LastCheckDate, so only an exactly empty node
                    ' is seeded with "0" before it is parsed.
                    If GetNode(cfgItem.InfoServiceCounter) = String.Empty Then
                        SaveNode(cfgItem.InfoServiceCounter, CStr(0))
                    End If
                    Return CInt(GetNode(cfgItem.InfoServiceCounter))
                Catch ex As InvalidCastException
                    Return 0
                End Try
            End Get
            Set(ByVal value As Integer)
                SaveNode(cfgItem.InfoServiceCounter, CStr(value))
            End Set
        End Property

        Public Property CheckForUpdates() As Boolean
            Get
                Try
                    ' Same pattern as the other node-backed flags, so an unparseable value means
                    ' updates are checked.
                    Return CBool(GetNode(cfgItem.CheckForUpdates))
                Catch e As InvalidCastException
                    Return True
                End Try
            End Get
            Set(ByVal value As Boolean)
                SaveNode(cfgItem.CheckForUpdates, CStr(value))
            End Set
        End Property

        Public Property SignOnOff() As String
            Get
                Return GetNode(cfgItem.SignOnOff)
            End Get
            Set(ByVal value As String)
                Const ON_ = "ON"
                Const OFF_ = "OFF"
                ' Any value other than exactly "ON" or "OFF", including Nothing, is replaced by
                ' the cfgItem default. The node therefore receives only one of those two words or
                ' that default from this setter.
                If Not (value = ON_ Or value = OFF_) Then
                    value = cfgItem.SignOnOff.Default
                End If
                SaveNode(cfgItem.SignOnOff, value)
            End Set
        End Property

        Public Property AutoComplete() As Boolean
            Get
                Try
                    ' Dataset-backed flags are written as CInt of the Boolean, which in VB is -1
                    ' for True and 0 for False, and CBool turns "-1" back into True. Any
                    ' exception, not only a failed cast, falls back to the parsed Default.
                    Return CBool(GetFromDataset(cfgItem.AutoComplete))
                Catch ex As Exception
                    ' If the Default text itself cannot be converted, that exception is thrown
                    ' inside the Catch and reaches the caller.
                    Return CBool(cfgItem.AutoComplete.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                ' For example, True is saved as "-1" and False as "0".
                SaveIntoDataset(cfgItem.AutoComplete, CInt(Value).ToString)
            End Set
        End Property

        Public Property AutoBackup() As Integer
            Get
                Try
                    ' Integer settings store their decimal text, and a missing or unparseable
                    ' entry yields the Default converted with CInt.
                    Return CInt(GetFromDataset(cfgItem.AutoBackup))
                Catch ex As Exception
                    Return CInt(cfgItem.AutoBackup.Default)
                End Try
            End Get
            Set(ByVal value As Integer)
                SaveIntoDataset(cfgItem.AutoBackup, value.ToString())
            End Set
        End Property

        Public Property MaxBackupCount() As Integer
            Get
                Try
                    ' The same fallback applies to the backup limit: a dataset value that cannot
                    ' be read or parsed gives CInt of the Default.
                    Return CInt(GetFromDataset(cfgItem.MaxBackupCount))
                Catch ex As Exception
                    Return CInt(cfgItem.MaxBackupCount.Default)
                End Try
            End Get
            Set(ByVal value As Integer)
                SaveIntoDataset(cfgItem.MaxBackupCount, value.ToString())
            End Set
        End Property

        Public Property UserDiscount() As Integer
            Get
                Try
                    ' Whole numbers only are kept, because the value is written with ToString of
                    ' an Integer and read back with CInt.
                    Return CInt(GetFromDataset(cfgItem.UserDiscount))
                Catch ex As Exception
                    Return CInt(cfgItem.UserDiscount.Default)
                End Try
            End Get
            Set(ByVal Value As Integer)
                SaveIntoDataset(cfgItem.UserDiscount, Value.ToString)
            End Set
        End Property

        Public Property PriceFormat() As TNumericPrecision
            Get
                Try
                    ' The enum is saved as its integer text and read back through CByte, so only
                    ' values from 0 to 255 parse. The resulting Byte converts implicitly to
                    ' TNumericPrecision.
                    Return CByte(GetFromDataset(cfgItem.PriceFormat))
                Catch ex As Exception
                    Return CByte(cfgItem.PriceFormat.Default)
                End Try
            End Get
            Set(ByVal Value As TNumericPrecision)
                SaveIntoDataset(cfgItem.PriceFormat, CInt(Value).ToString)
            End Set
        End Property

        Public Property QttyFormat() As TNumericPrecision
            Get
                Try
                    ' Shares TNumericPrecision with PriceFormat but uses its own entry, so the two
                    ' precisions are set independently.
                    Return CByte(GetFromDataset(cfgItem.QttyFormat))
                Catch ex As Exception
                    Return CByte(cfgItem.QttyFormat.Default)
                End Try
            End Get
            Set(ByVal Value As TNumericPrecision)
                SaveIntoDataset(cfgItem.QttyFormat, CInt(Value).ToString)
            End Set
        End Property

        Public Property OperationsLockMode() As EnumLockModes
            Get
                Try
                    ' Read through CInt rather than CByte, which matches the Integer text the
                    ' setter writes.
                    Return CInt(GetFromDataset(cfgItem.OperationsLockMode))
                Catch ex As Exception
                    Return CInt(cfgItem.OperationsLockMode.Default)
                End Try
            End Get
            Set(ByVal value As EnumLockModes)
                SaveIntoDataset(cfgItem.OperationsLockMode, CInt(value).ToString())
            End Set
        End Property

        Public Property MustLogAdvancedData() As Boolean
            Get
                Try
                    ' When isRegulation18 is True, the getter returns True whatever is stored, and
                    ' OrElse skips the dataset read entirely. The setter still saves the given
                    ' value, so clearing the flag has no visible effect while that condition
                    ' holds.
                    Return isRegulation18 OrElse CBool(GetFromDataset(cfgItem.LogAdvancedData))
                Catch ex As Exception
                    Return isRegulation18 OrElse CBool(cfgItem.LogAdvancedData.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.LogAdvancedData, CInt(Value).ToString)
            End Set
        End Property

        Public Property Assistant() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.Assistant))
                Catch ex As Exception
                    Return CBool(cfgItem.Assistant.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.Assistant, CInt(Value).ToString)
            End Set
        End Property

        Public Property Serialization() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.Serialization))
                Catch ex As Exception
                    Return CBool(cfgItem.Serialization.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.Serialization, CInt(Value).ToString)
                ' Besides persisting the choice, the setter pushes it into
                ' Common.Serialization.IsSerializationEnabled so running code sees the change at
                ' once. The getter reads only the dataset and does not resync that flag.
                Global.Telbebex.Common.Serialization.IsSerializationEnabled = Value
            End Set
        End Property

        Public Property SenderaEmail() As String
            Get
                Try
                    Return GetNode(cfgItem.SenderaEmail)
                Catch ex As InvalidCastException
                    ' On a cast failure this returns the text "True", which is what CStr(True)
                    ' produces.
                    Return CStr(True)
                End Try
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.SenderaEmail, value)
            End Set
        End Property

        Public Property SenderaPassword() As String
            Get
                Try
                    Return GetNode(cfgItem.SenderaPassword)
                Catch ex As InvalidCastException
                    ' Falls back to "True" in the same way as SenderaEmail. The password text is
                    ' otherwise returned exactly as stored.
                    Return CStr(True)
                End Try
            End Get
            Set(ByVal value As String)
                SaveNode(cfgItem.SenderaPassword, value)
            End Set
        End Property

        Public Property ShowStatusBar() As Boolean
            Get
                Try
                    ' Display flags like this use the same -1/0 encoding and the same Default
                    ' fallback as AutoComplete.
                    Return CBool(GetFromDataset(cfgItem.ShowStatusBar))
                Catch ex As Exception
                    Return CBool(cfgItem.ShowStatusBar.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.ShowStatusBar, CInt(Value).ToString)
            End Set
        End Property

        Public Property ShowInfoPanels() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.ShowInfoPanels))
                Catch ex As Exception
                    Return CBool(cfgItem.ShowInfoPanels.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.ShowInfoPanels, CInt(Value).ToString)
            End Set
        End Property

        Public Property ShowToolbar() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.ShowToolbar))
                Catch ex As Exception
                    Return CBool(cfgItem.ShowToolbar.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.ShowToolbar, CInt(Value).ToString)
            End Set
        End Property

        Public Property Wizard() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.Wizard))
                Catch ex As Exception
                    Return CBool(cfgItem.Wizard.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.Wizard, CInt(Value).ToString)
            End Set
        End Property

        Public Property WarningSaveChages() As Boolean
            Get
                Try

                    ' A stored "0" turns the warning off, and any unreadable value restores the
                    ' entry's Default.
                    Return CBool(GetFromDataset(cfgItem.WarningSaveChages))
                Catch ex As Exception
                    Return CBool(cfgItem.WarningSaveChages.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.WarningSaveChages, CInt(Value).ToString)
            End Set
        End Property

        Public Property ColoredInvalidQtty() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.ColoredInvalidQtty))
                Catch ex As Exception
                    Return CBool(cfgItem.ColoredInvalidQtty.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.ColoredInvalidQtty, CInt(Value).ToString)
            End Set
        End Property

        Public Property HideDeliveryPrices() As Boolean
            Get
                Try
                    ' This flag is stored independently of HideQuantityInGoods, so each can be
                    ' toggled without affecting the other.
                    Return CBool(GetFromDataset(cfgItem.HideDeliveryPrices))
                Catch ex As Exception
                    Return CBool(cfgItem.HideDeliveryPrices.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.HideDeliveryPrices, CInt(Value).ToString)
            End Set
        End Property

        Public Property HideQuantityInGoods() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.HideQuantityInGoods))
                Catch ex As Exception
                    Return CBool(cfgItem.HideQuantityInGoods.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.HideQuantityInGoods, CInt(Value).ToString)
            End Set
        End Property

        Public Property AllowSaleWithNoPrice() As Boolean
            Get
                Try
                    ' Read on each access, so a change saved here is visible on the very next
                    ' read.
                    Return CBool(GetFromDataset(cfgItem.AllowSaleWithNoPrice))
                Catch ex As Exception
                    Return CBool(cfgItem.AllowSaleWithNoPrice.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.AllowSaleWithNoPrice, CInt(Value).ToString)
            End Set
        End Property

        Public Property AllowChangeSalePrice() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.AllowChangeSalePrice))
                Catch ex As Exception
                    Return CBool(cfgItem.AllowChangeSalePrice.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.AllowChangeSalePrice, CInt(Value).ToString)
            End Set
        End Property

        Public Property AutoPrepaid() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.AutoPrepaid))
                Catch ex As Exception
                    Return CBool(cfgItem.AutoPrepaid.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.AutoPrepaid, CInt(Value).ToString)
            End Set
        End Property

        Public Property CodeSort() As Boolean
            Get
                Try
                    Return CBool(GetFromDataset(cfgItem.CodeSort))
                Catch ex As Exception
                    Return CBool(cfgItem.CodeSort.Default)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                SaveIntoDataset(cfgItem.CodeSort, CInt(Value).ToString)
            End Set
        End Property

        Public Property Restriction() As TRestriction
            Get
                Try
                    ' Stored as integer text and narrowed with CByte on read. A value outside 0 to
                    ' 255 throws OverflowException, which this general Catch turns into the
                    ' Default.
                    Return CByte(GetFromDataset(cfgItem.Restriction))
                Catch ex As Exception
                    Return CByte(cfgItem.Restriction.Default)
                End Try
            End Get
            Set(ByVal Value As TRestriction)
                SaveIntoDataset(cfgItem.Restriction, CInt(Value).ToString)
            End Set
        End Property

        Public Property OperationType() As TOperationType
            Get
                Try
                    ' Uses the same Byte narrowing and Default fallback as Restriction.
                    Return CByte(GetFromDataset(cfgItem.OperationType))
                Catch ex As Exception
                    Return CByte(cfgItem.OperationType.Default)
                End Try
            End Get
            Set(ByVal Value As TOperationType)
                SaveIntoDataset(cfgItem.OperationType, CInt(Value).ToString)
            End Set
        End Property

        Public Property PaymentMethod() As TPaymentMethod
            Get
                Try
                    ' The payment method is read the same way, and the Byte converts implicitly to
                    ' TPaymentMethod.
                    Return CByte(GetFromDataset(cfgItem.PaymentMethod))
                Catch ex As Exception
                    Return CByte(cfgItem.PaymentMethod.Default)
                End Try
            End Get
            Set(ByVal Value As TPaymentMethod)
                SaveIntoDataset(cfgItem.PaymentMethod, CInt(Value).ToString)
            End Set
        End Property
    End Class
End Namespace
