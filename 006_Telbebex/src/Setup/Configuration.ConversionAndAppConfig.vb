' Keeps program settings in two stores and moves values between them: an XML appSettings file,
' read through an in-memory cache, and a configuration table in the database. GetNode and SaveNode
' handle the file. GetNode serves values from configHash and otherwise reads the file, adding a
' missing entry with its default. SaveNode updates the cache before rewriting the file.
' Program-level values are encrypted on disk, while other levels get the CFGKeyName prefix on
' their key. Conversion and CheckSpecials rewrite or seed database rows keyed by user ID, with -1
' as the shared row, and a separate routine decides isRegulation18 from the registry and two files
' and writes the enabled marker back to all three.
Imports System.Data
Imports Telbebex.Common.Crypto
Imports Telbebex.Controls
Imports Telbebex.Data
Imports Telbebex.Common.CommonModule
Imports System.IO
Imports System.Xml
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace Setup
    Partial Public Class Configuration

#Region "Constants"
#End Region

#Region "Fields"

        ' Add Cache configurations

#End Region

#Region "Changes between major versions"

        ''' <summary>
        ''' Upgrades stored settings from the version passed in. Only "3.01" and "3.06" do any work,
        ''' and any other version returns True without changes. Each step returns False as soon as a
        ''' save fails, so the later steps of that version are skipped and the earlier writes stay
        ''' in place.
        ''' </summary>
        Public Function Conversion(ByVal db As Database, ByVal CurrentVersion As String) As Boolean
            Const ConversionSuccessful As Boolean = True
            Select Case CurrentVersion

                ' Turns the old pair of settings into one work method: a complex-warehouse flag at
                ' index 23 and a lot method at index 28. The file copy is handled first, then the
                ' database row for UserID -1.
                Case "3.01"
                    Dim value As Integer
                    Dim bComplex As Boolean
                    Dim eLotMethod As TLotMethod
                    Dim TMethod As TWorkMethod

                    ' Default when lots are off. It also stays when the lot method matches none of
                    ' the four cases.
                    TMethod = TWorkMethod.NoLotsAveragePrice

                    ' GetNode returns a string that is converted implicitly, so the default "0"
                    ' gives False.
                    bComplex = GetNode(New ConfigurationItem With {.Index = CStr(23), .Default = "0", .Level = TConfigurationLevel.Database})

                    If bComplex Then
                        eLotMethod = GetNode(New ConfigurationItem With {.Index = CStr(28), .Default = "0", .Level = TConfigurationLevel.Database})
                        Select Case eLotMethod
                            Case TLotMethod.FIFO : TMethod = TWorkMethod.LotsFIFO
                            Case TLotMethod.LIFO : TMethod = TWorkMethod.LotsLIFO
                            Case TLotMethod.Choice : TMethod = TWorkMethod.LotsChoise
                            Case TLotMethod.FEFO : TMethod = TWorkMethod.LotsFEFO
                        End Select
                    End If

                    ' The enum is saved as its integer value, not as its member name.
                    value = TMethod
                    If Not SaveNode(cfgItem.WorkMethod, value.ToString()) Then Return Not ConversionSuccessful

                    ' дали съществува ред в configuration WHERE [Key]='configkey23' 
                    ' ако го няма, то този ред не е съществувал,
                    ' а програмата се е ползвала в нелотово състояние => без да проверяваме cfgDATcomplexWarehouse.Default (eLotMethod) - не е записан
                    If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]='configkey23' AND UserID=-1")) > 0 Then

                        ' Restarts from the default so that the database result depends only on
                        ' the database values for keys 23 and 28, not on the file values read
                        ' above.
                        TMethod = TWorkMethod.NoLotsAveragePrice

                        ' CBool reads the stored text, so "-1" or "True" give True and "0" gives
                        ' False.
                        If CBool(db.ExecuteScalar("SELECT [Value] FROM configuration WHERE [Key]='configkey23' AND UserID=-1")) Then
                            Select Case CInt(db.ExecuteScalar("SELECT [Value] FROM configuration WHERE [Key]='configkey28' AND UserID=-1"))
                                Case TLotMethod.FIFO : TMethod = TWorkMethod.LotsFIFO
                                Case TLotMethod.LIFO : TMethod = TWorkMethod.LotsLIFO
                                Case TLotMethod.Choice : TMethod = TWorkMethod.LotsChoise
                                Case TLotMethod.FEFO : TMethod = TWorkMethod.LotsFEFO
                            End Select
                        End If
                    End If

                    ' Key 23 is reused here. Before this step it held the complex-warehouse flag,
                    ' and afterwards it holds the work method. It is stored as a number, like
                    ' the file copy above.
                    If SaveKey(db, -1, "configkey23", CInt(TMethod).ToString()) < 1 Then Return Not ConversionSuccessful

                    ' cfgRETAILRestrictedAreaFrequentlyUsed
                    value = -1
                    ' If key 40 holds -1, the numeric form of True, key 56 gets 0. Any other
                    ' stored value gives key 56 the value -1.
                    If CInt(db.ExecuteScalar("SELECT [Value] FROM configuration WHERE [Key]='configkey40' AND UserID=-1")) = -1 Then
                        value = 0
                    End If
                    If SaveKey(db, -1, "configkey56", value.ToString()) < 1 Then Return Not ConversionSuccessful

                    Return ConversionSuccessful

                ' Replaces the user-level boolean at index 7 with a print-receipt source, where
                ' True becomes FPServerOld and False becomes None. The file is converted first,
                ' then every database row of key 7 across all users.
                Case "3.06"
                    Dim value As TPrintReceiptSource
                    Dim bApplyFDPsettings As Boolean
                    bApplyFDPsettings = GetNode(New ConfigurationItem With {.Index = CStr(7), .Default = "0", .Level = TConfigurationLevel.User})
                    If bApplyFDPsettings Then
                        If bApplyFDPsettings = True Then
                            value = TPrintReceiptSource.FPServerOld
                        End If
                    Else
                        value = TPrintReceiptSource.None
                    End If
                    If Not SaveNode(cfgItem.FPPrintSource, CInt(value).ToString()) Then Return Not ConversionSuccessful

                    ' Each row keeps its own UserID, so per-user values are converted one by one.
                    ' For example, a stored "-1" becomes FPServerOld and is written back as its
                    ' enum number under the same key.
                    For Each row As DataRow In db.ExecuteDataset("SELECT UserID, [Value] FROM configuration WHERE [Key] = 'configkey7'").Tables(0).Rows
                        bApplyFDPsettings = CBool(row("Value"))
                        If bApplyFDPsettings Then
                            If bApplyFDPsettings = True Then
                                value = TPrintReceiptSource.FPServerOld
                            End If
                        Else
                            value = TPrintReceiptSource.None
                        End If
                        If SaveKey(db, CInt(row("UserID")), "configkey7", CInt(value).ToString()) < 1 Then Return Not ConversionSuccessful
                    Next

                    Return ConversionSuccessful
            End Select
            Return ConversionSuccessful
        End Function
#End Region

#Region "Procedures"

        ''' <summary>
        ''' Seeds the missing database rows for UserID -1, taking each value from the local file
        ''' through GetNode. Each insert is guarded by a count check, so existing database values
        ''' are left untouched. The result of each SaveKey is not checked.
        ''' </summary>
        Private Sub CheckSpecials(ByVal db As Database)
            Dim sGetKey As String = String.Empty

            sGetKey = CFGKeyName + CStr(cfgItem.AutoProduce.Index)
            ' The key is passed as a query parameter, and the count tests only for the shared row,
            ' so rows for other users don't count.
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                SaveKey(db, -1, sGetKey, GetNode(cfgItem.AutoProduce))
            End If

            'cfgDATenterDocumentOnlyWithEnoughMoneys 
            sGetKey = CFGKeyName + CStr(cfgItem.NegativeQtty.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                SaveKey(db, -1, sGetKey, GetNode(cfgItem.NegativeQtty))
            End If

            sGetKey = CFGKeyName + CStr(cfgItem.VATPrice.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                ' With Russian language and Russia as the country, a missing VAT-price row is
                ' stored as -1, the numeric form of True, and the file value is ignored.
                If (TLanguage.ruRussia = Language) And (TCountry.Russia = Country) Then
                    'ако е зададена страна Русия и руски език запаметяваме по подразбиране цена с ДДС
                    SaveKey(db, -1, sGetKey, "-1")
                Else
                    SaveKey(db, -1, sGetKey, GetNode(cfgItem.VATPrice))
                End If
            End If

            sGetKey = CFGKeyName + CStr(cfgItem.WorkMethod.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                SaveKey(db, -1, sGetKey, GetNode(cfgItem.WorkMethod))
            End If

            sGetKey = CFGKeyName + CStr(cfgItem.VATPercent.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                SaveKey(db, -1, sGetKey, GetNode(cfgItem.VATPercent))
            End If

            sGetKey = CFGKeyName + CStr(cfgItem.DocsByObjects.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                ' Unlike the other keys, this one is seeded from the item's built-in default, not
                ' from the file.
                SaveKey(db, -1, sGetKey, cfgItem.DocsByObjects.Default)
            End If

            sGetKey = CFGKeyName + CStr(cfgItem.VATRegistration.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                SaveKey(db, -1, sGetKey, GetNode(cfgItem.VATRegistration))
            End If

            sGetKey = CFGKeyName + CStr(cfgItem.OSSRegistration.Index)
            If CInt(db.ExecuteScalar("SELECT COUNT(1) FROM configuration WHERE [Key]=? AND UserID=?", {sGetKey, -1})) <= 0 Then
                SaveKey(db, -1, sGetKey, GetNode(cfgItem.OSSRegistration))
            End If

        End Sub

        ''' <summary>
        ''' First adds a fresh string column for the user, dropping any existing column of that
        ''' name, and then calls Clone(-1, UserID). AcceptChanges at the end marks all rows
        ''' unchanged, so these edits don't show as pending.
        ''' </summary>
        Public Sub AddUser(ByVal UserID As Integer)
            AddColumn(GetColumnName(UserID))
            Clone(-1, UserID)
            dsConfig.Tables("Current").AcceptChanges()
        End Sub
        Public Sub DeleteUser(ByVal UserID As Integer)
            ' Columns.Remove throws ArgumentException when the table has no such column.
            dsConfig.Tables("Current").Columns.Remove(GetColumnName(UserID))
            dsConfig.Tables("Current").AcceptChanges()
        End Sub

        ''' <summary>
        ''' Writes the message to the database application log under the active user, and only when
        ''' advanced logging is switched on.
        ''' </summary>
        Public Sub LogAdvancedData(ByVal db As Database, ByVal message As String)
            If MustLogAdvancedData Then
                db.ApplicationLog(message, ActiveUserID)
            End If
        End Sub

        ''' <summary>
        ''' Returns the cached DatabaseGUID, creating one on first use when the cache holds "0" or
        ''' is empty. Any exception yields an empty string and leaves the cache as it was.
        ''' </summary>
        Public Function GetDatabaseGUID(ByVal db As Database) As String
            Dim GuidResult As String = DatabaseGUID

            Try
                If GuidResult = "0" Or String.IsNullOrEmpty(GuidResult) Then
                    GuidResult = System.Guid.NewGuid.ToString

                    Dim newKey As String = "  INSERT INTO configuration ([Key], [Value], UserID) VALUES (?, ?, ?)"

                    ' The new GUID is inserted as the shared row for key 73 and then read back, so
                    ' the cache and the return value hold what the database query returns.
                    db.ExecuteNonQuery(newKey, {"configkey73", GuidResult, -1})

                    GuidResult = CStr(db.ExecuteScalar("SELECT TOP 1 [value] FROM configuration WHERE UserID = -1 AND [key]='configkey73'"))

                    DatabaseGUID = GuidResult

                End If
                Return GuidResult
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Stores the ID in the local file. The save result is not passed back to the caller.
        ''' </summary>
        Public Sub SetWorkStationLockedObjectID(ByVal objectID As Integer)
            Dim SetValue As String
            SetValue = CStr(objectID)
            SaveNode(cfgItem.WorkStationLockedObjectID, SetValue)
        End Sub

        ''' <summary>
        ''' Returns 0 when no object is locked. A nonzero ID is checked against the objects table.
        ''' If the lookup gives Nothing, the file setting is reset to 0 so later calls skip the
        ''' query. Any exception returns the item's default converted to Integer.
        ''' </summary>
        Public Function GetWorkStationLockedObjectID(ByRef dbApplication As Database) As Integer
            Try
                Dim cfgValue As Integer = GetNode(cfgItem.WorkStationLockedObjectID)
                If cfgValue <> 0 Then
                    Dim obj As Object = dbApplication.ExecuteScalar("SELECT TOP 1 ID FROM objects WHERE ID = ?", {cfgValue})
                    If obj Is Nothing Then
                        SetWorkStationLockedObjectID(0)
                        Return 0
                    Else
                        Return cfgValue
                    End If
                Else
                    Return cfgValue
                End If
            Catch ex As Exception
                Return CInt(cfgItem.WorkStationLockedObjectID.Default)
            End Try
        End Function

#End Region

#Region "Regulation 18"

        ''' <summary>
        ''' Always False outside Bulgaria. Only a True result is kept in m_Regulation18, so while
        ''' the check fails it is repeated on every read, registry and file access included.
        ''' </summary>
        Public ReadOnly Property isRegulation18() As Boolean
            Get
                If Country <> TCountry.Bulgaria Then
                    Return False
                Else
                    If m_Regulation18 Then Return m_Regulation18

                    m_Regulation18 = CheckRegulation18()
                    Return m_Regulation18
                End If
            End Get
        End Property

        ''' <summary>
        ''' Looks for the enabled marker in three places and stops at the first that has it: the
        ''' Integration registry value, the Integration.res file in the startup folder, then the
        ''' file at GetPathToGAC. When found, the marker is written back to all three places. The
        ''' return value is whether it was found.
        ''' </summary>
        Public Function CheckRegulation18() As Boolean
            Dim ProductIntegrationInRegistry As String = ""
            Dim ProductIntegrationRestiger As String = ""
            Dim ProductIntegration As String = ""
            Dim PathToFile As String = ""
            Dim LoadFromFile As Boolean = False
            Dim RootPath As String = Application.StartupPath

            ' GetValue returns Nothing when the key or value is missing, so the second read runs
            ' only for an existing value.
            If Not My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Telbebex", "Integration", Nothing) Is Nothing Then
                ProductIntegrationInRegistry = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Telbebex", "Integration", ""))
                LoadFromFile = CheckSUPTOProduct(ProductIntegrationInRegistry)
            End If

            If (LoadFromFile = False) Then
                If (File.Exists(Path.Combine(RootPath, "Integration.res"))) Then
                    Using reader As New StreamReader(Path.Combine(RootPath, "Integration.res"))
                        ProductIntegrationRestiger = reader.ReadToEnd()
                        ' Spaces are removed before the check, so "1 0 0" reads the same as "100".
                        ProductIntegrationRestiger = ProductIntegrationRestiger.Replace(" ", "")
                    End Using
                    LoadFromFile = CheckSUPTOProduct(ProductIntegrationRestiger)

                End If
            End If

            PathToFile = GetPathToGAC()

            If (LoadFromFile = False) Then
                If (File.Exists(PathToFile)) Then
                    Using reader As New StreamReader(PathToFile)
                        ProductIntegration = reader.ReadToEnd()
                        ProductIntegration = ProductIntegration.Replace(" ", "")
                    End Using
                    LoadFromFile = CheckSUPTOProduct(ProductIntegration)
                End If
            End If

            Try
                If (LoadFromFile = True) Then

                    ' Fallback used when the registry value is missing: 255 zeros. SetSUPTOProduct
                    ' then sets position 1, giving "1" followed by 254 zeros.
                    ProductIntegrationInRegistry = "0".PadRight(255, CType("0", Char))

                    ProductIntegrationRestiger = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Telbebex\", "Integration", ProductIntegrationInRegistry))

                    ' Only the first character changes, and the rest of the existing string is
                    ' kept.
                    ProductIntegrationInRegistry = SetSUPTOProduct(ProductIntegrationRestiger, 1)

                    ' Each of the three writes has its own empty catch. A failed registry write,
                    ' for example without rights to that machine key, doesn't stop the file
                    ' writes.
                    Try
                        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Telbebex\", "Integration", ProductIntegrationInRegistry)
                    Catch ex As Exception
                    End Try

                    Try
                        Using writer As New StreamWriter(PathToFile)
                            ' WriteLine appends a line break. This doesn't affect the later check,
                            ' which only looks at the first character.
                            writer.WriteLine(ProductIntegrationInRegistry.ToString())
                        End Using
                    Catch ex As Exception
                    End Try

                    Try
                        Using writer As New StreamWriter(Path.Combine(RootPath, "Integration.res"))
                            writer.WriteLine(ProductIntegrationInRegistry.ToString())
                        End Using
                    Catch ex As Exception
                    End Try

                End If

            Catch ex As Exception
                ErrorReport.ShowError(ex, "CheckRegulation18", "Проверка за Наредба 18")
            End Try

            Return LoadFromFile
        End Function

        ''' <summary>
        ''' True only when the string contains a "1" and its first character is "1". For example,
        ''' "1000" gives True, "0100" gives False and an empty string gives False.
        ''' </summary>
        Private Function CheckSUPTOProduct(ByVal ss As String) As Boolean
            Dim bRet As Boolean

            Dim ProductIndex As Integer = 1 ' Наредба  18

            If Not ss.Contains("1") Then
                Return False
            Else
                For Each c As Char In ss.ToCharArray()
                    If (ProductIndex = 1) Then
                        Return CBool(IIf(c = "1"c, True, False))
                    End If
                    ProductIndex += 1
                Next
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Copies the string, replacing the character at 1-based position lProductID with "1", or
        ''' with "0" when Flag is False. The length never changes, so a position beyond the end
        ''' leaves the text as it was. For example, ("000", 2) gives "010".
        ''' </summary>
        Public Function SetSUPTOProduct(ByVal value As String, _
                            ByVal lProductID As Integer, _
                            Optional ByVal Flag As Boolean = True) As String
            Dim ProductIndex As Integer = 1

            Dim sb As New System.Text.StringBuilder

            For Each ch As Char In value.ToCharArray
                If (ProductIndex = lProductID) Then
                    ' IIf returns an Integer boxed as Object, and Append writes it as the digit 1
                    ' or 0.
                    sb.Append(IIf(Flag, 1, 0))
                Else
                    sb.Append(ch)
                End If
                ProductIndex += 1
            Next

            Return sb.ToString()
        End Function

        Public Function GetPathToGAC() As String

            Dim Path As String = System.Text.RegularExpressions.Regex.Replace( _
                                    GetType(Form).Assembly.CodeBase, _
                                     "file:///", "")

            Path = System.Text.RegularExpressions.Regex.Replace(Path, "/", "\")
            Path = Path.ToLowerInvariant
            Path = Path.Substring(0, Path.ToLowerInvariant.IndexOf("system.windows.forms"))
            Path &= "operations\v4.0_3.0.1.0__19a18076d9a2c454\Integration.dll"

            Return Path
        End Function


        ''' <summary>
        ''' Maps an exact, case-sensitive column name to its enum member. Any other text, Nothing
        ''' included, gives None.
        ''' </summary>
        Public Shared Function GetAdditionalColumn(ByVal name As String) As TAdditionalColumns

            Dim Column As TAdditionalColumns

            If name = "Code" Then
                Column = TAdditionalColumns.Code
            ElseIf name = "Barcode" Then
                Column = TAdditionalColumns.Barcode
            ElseIf name = "Catalog" Then
                Column = TAdditionalColumns.Catalog
            ElseIf name = "Note" Then
                Column = TAdditionalColumns.Note
            ElseIf name = "StoreQuantity" Then
                Column = TAdditionalColumns.StoreQuantity
            ElseIf name = "Currency" Then
                Column = TAdditionalColumns.Currency
            Else
                Column = TAdditionalColumns.None
            End If

            Return Column

        End Function

#End Region

#Region "Functions"

        ''' <summary>
        ''' Appends a row and fills it through index Rows.Count - 1, which is the new row because
        ''' Add places it last. CInt(Item.Index) throws if the index isn't numeric text.
        ''' </summary>
        Private Sub AddRow(ByVal Item As ConfigurationItem)
            dsConfig.Tables("Current").Rows.Add( _
                dsConfig.Tables("Current").NewRow)
            dsConfig.Tables("Current").Rows(dsConfig.Tables("Current").Rows.Count - 1)("Index") = CInt(Item.Index)
            dsConfig.Tables("Current").Rows(dsConfig.Tables("Current").Rows.Count - 1)("Level") = CInt(Item.Level)
            dsConfig.Tables("Current").Rows(dsConfig.Tables("Current").Rows.Count - 1)("Default") = CStr(Item.Default)
        End Sub

        ''' <summary>
        ''' Recreating a column discards any values it held. The new column defaults to an empty
        ''' string, so new rows never read DBNull there.
        ''' </summary>
        Private Sub AddColumn(ByVal ColumnName As String)
            If dsConfig.Tables("Current").Columns.IndexOf(ColumnName) > -1 Then
                dsConfig.Tables("Current").Columns.Remove(ColumnName)
            End If
            dsConfig.Tables("Current").Columns.Add(ColumnName)
            dsConfig.Tables("Current").Columns(ColumnName).DataType = System.Type.GetType("System.String")
            dsConfig.Tables("Current").Columns(ColumnName).DefaultValue = String.Empty
        End Sub

        ''' <summary>
        ''' Fills configHash from the file in one pass, instead of one file read per item in
        ''' GetNode. Every public field of cfgItem is indexed by its on-disk key, with the
        ''' CFGKeyName prefix added for non-Program items, and the first field wins on duplicate
        ''' keys. Any exception is swallowed, leaving the cache with whatever was read up to that
        ''' point.
        ''' </summary>
        Public Sub LoadAppConfig()
            Try
                Dim sKey As String
                Dim sValue As String
                Dim sValueNew As String

                Dim configFile As New System.Xml.XmlDocument
                ' Setting XmlResolver to Nothing stops the document from resolving external
                ' resources while it loads.
                configFile.XmlResolver = Nothing
                Dim typeItem As System.Type = cfgItem.GetType
                Dim dict As New Dictionary(Of String, ConfigurationItem)
                Dim items As Reflection.FieldInfo() = typeItem.GetFields()
                Dim index As Integer
                Dim item As ConfigurationItem

                For index = 0 To items.Length - 1
                    item = CType(items(index).GetValue(cfgItem), ConfigurationItem)
                    If item.Level <> TConfigurationLevel.Program Then
                        ' Program configuration keys should not be casted to User configuration keys
                        item.Index = CFGKeyName + item.Index
                    End If
                    If item.Index IsNot Nothing Then
                        If Not dict.ContainsKey(item.Index) Then
                            dict.Add(item.Index, item)
                        End If
                    End If
                Next

                configFile.Load(ConfigFileName)

                'Read the AppSettings key/values one by one from the XML file
                Dim reader As XmlReader = XmlReader.Create(New System.IO.StringReader(configFile.InnerXml))
                Using (reader)
                    While reader.Read()
                        If reader.NodeType = XmlNodeType.Element Then
                            If reader.LocalName = "add" Then
                                sKey = reader.GetAttribute("key")
                                sValue = reader.GetAttribute("value")

                                ' Keys in the file that match no item are ignored. Program-level
                                ' values are decrypted, and a "Bad Data" result falls back to the
                                ' item default without rewriting the file.
                                If dict.ContainsKey(sKey) Then
                                    sValueNew = sValue
                                    If dict(sKey).Level = TConfigurationLevel.Program Then
                                        sValueNew = DecryptText(sValue)
                                        If sValueNew = "Bad Data" Then
                                            sValueNew = dict(sKey).Default
                                        End If
                                    End If

                                    ' A value that is already cached, or a key repeated later in
                                    ' the file, is not replaced, so the first value seen wins.
                                    If Not configHash.Contains(dict(sKey)) Then
                                        configHash.Add(dict(sKey), sValueNew)
                                    End If
                                End If

                            End If

                        End If
                    End While
                End Using
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Returns the value as text, from the cache when present. Otherwise it reads the file and
        ''' caches the result, so later calls for the same item are served from the cache.
        ''' </summary>
        Private Function GetNode(ByVal Item As ConfigurationItem) As String
            Dim Key As String
            Dim Value As String

            Key = Item.Index
            Value = String.Empty
            If Item.Level <> TConfigurationLevel.Program Then
                ' Program configuration keys should not be casted to User configuration keys
                Item.Index = CFGKeyName + Key
            End If

            If configHash.Contains(Item) Then
                Return configHash(Item).ToString()
            Else
                If Item.Level <> TConfigurationLevel.Program Then
                    ' Program configuration keys should not be casted to User configuration keys
                    Key = CFGKeyName + Key
                End If

                Try
                    Dim configFile As New XmlDocument
                    configFile.XmlResolver = Nothing
                    configFile.Load(ConfigFileName)
                    Dim Node As XmlElement = DirectCast(configFile.DocumentElement.SelectSingleNode("/configuration/appSettings/add[@key='" + Key + "']"), XmlElement)

                    If Node IsNot Nothing Then
                        Value = Node.Attributes.GetNamedItem("value").Value
                        If Item.Level = TConfigurationLevel.Program Then
                            Value = DecryptText(Value)
                            ' A stored value that can't be decrypted is replaced on disk with the
                            ' default through SaveNode.
                            If Value = "Bad Data" Then
                                SaveNode(Item, Item.Default)
                                Value = Item.Default
                            End If
                        End If
                    Else
                        ' A missing entry is added with the default, encrypted for Program-level
                        ' items, and the file is saved so the key exists next time. If the file
                        ' lacks appSettings, that element is created first.
                        Node = configFile.CreateElement("add")
                        Node.SetAttribute("key", Key)
                        If Item.Level = TConfigurationLevel.Program Then
                            Node.SetAttribute("value", EncryptText(Item.Default))
                        Else
                            Node.SetAttribute("value", Item.Default)
                        End If
                        Dim xn As XmlNode = configFile.DocumentElement.SelectSingleNode("/configuration/appSettings")
                        If xn IsNot Nothing Then
                            xn.AppendChild(Node)
                        Else
                            ' Only the /configuration root must exist. Without it, xn is Nothing
                            ' and the exception path below returns the default.
                            xn = configFile.DocumentElement.SelectSingleNode("/configuration")
                            xn.AppendChild(configFile.CreateElement("appSettings"))
                            xn = configFile.DocumentElement.SelectSingleNode("/configuration/appSettings")
                            xn.AppendChild(Node)
                        End If
                        configFile.Save(ConfigFileName)
                        Value = Item.Default
                    End If
                Catch ex As Exception
                    ' Any failure is shown to the user and the default is returned, and the
                    ' default is still cached below.
                    ErrorReport.ShowError(ex, "Configuration.GetNode", "")
                    Value = Item.Default
                End Try

                If Not configHash.Contains(Item) Then
                    configHash.Add(Item, Value)
                End If

                Return Value
            End If
        End Function


        ''' <summary>
        ''' Writes the cache first and the file second, so if the file write fails the method
        ''' returns False but the new value stays in memory. Program-level values are encrypted only
        ''' on disk, and the cache keeps plain text.
        ''' </summary>
        Private Function SaveNode(ByVal Item As ConfigurationItem, ByVal Value As String) As Boolean
            Dim Key As String
            Key = Item.Index
            Try
                If configHash.Contains(Item) Then
                    configHash(Item) = Value
                Else
                    configHash.Add(Item, Value)
                End If

                If Item.Level = TConfigurationLevel.Program Then
                    Value = EncryptText(Value)
                Else
                    ' Program configuration keys should not be casted to User configuration keys
                    Key = CFGKeyName + Key
                End If

                Dim configFile As New XmlDocument
                configFile.XmlResolver = Nothing
                configFile.Load(ConfigFileName)
                Dim Node As XmlElement = DirectCast( _
                    configFile.DocumentElement.SelectSingleNode("/configuration/appSettings/add[@key='" + Key + "']"), XmlElement)

                If Node IsNot Nothing Then
                    Node.Attributes.GetNamedItem("value").Value = Value
                Else
                    Node = configFile.CreateElement("add")
                    Node.SetAttribute("key", Key)
                    Node.SetAttribute("value", Value)
                    Dim xn As XmlNode = configFile.DocumentElement.SelectSingleNode("/configuration/appSettings")
                    If xn IsNot Nothing Then
                        xn.AppendChild(Node)
                    Else
                        xn = configFile.DocumentElement.SelectSingleNode("/configuration")
                        xn.AppendChild(configFile.CreateElement("appSettings"))
                        xn = configFile.DocumentElement.SelectSingleNode("/configuration/appSettings")
                        xn.AppendChild(Node)
                    End If
                End If
                configFile.Save(ConfigFileName)
                Return True
            Catch ex As Exception
                ErrorReport.ShowError(ex, "Configuration.SaveNode", "")
                Return False
            End Try

        End Function

        ''' <remarks>Създава празен файл с име <see cref="ConfigFileName">ConfigFileName</see>.</remarks>
        Private Sub CreateAppConfig()
            ' WriteStartDocument(False) writes standalone="no". The result is an XML declaration
            ' with an empty configuration/appSettings pair, the root that GetNode and SaveNode
            ' need. The writer replaces any existing file of that name.
            Dim enc As System.Text.Encoding = New System.Text.UTF8Encoding()
            Dim xmlwriter As New XmlTextWriter(ConfigFileName, enc)
            xmlwriter.Formatting = Formatting.Indented
            xmlwriter.WriteStartDocument(False)
            xmlwriter.WriteStartElement("configuration")
            xmlwriter.WriteStartElement("appSettings")
            xmlwriter.WriteEndElement()
            xmlwriter.WriteEndElement()
            xmlwriter.Flush()
            xmlwriter.Close()
        End Sub

        ''' <summary>
        ''' Removes the language marker file for each of nine suffixes. The first failure skips the
        ''' remaining deletes and is reported.
        ''' </summary>
        Private Sub DeleteStartUpFile()
            Try
                If File.Exists(fileStartUp + ".bg") Then
                    File.Delete(fileStartUp + ".bg")
                End If
                If File.Exists(fileStartUp + ".en") Then
                    File.Delete(fileStartUp + ".en")
                End If
                If File.Exists(fileStartUp + ".de") Then
                    File.Delete(fileStartUp + ".de")
                End If
                If File.Exists(fileStartUp + ".ru") Then
                    File.Delete(fileStartUp + ".ru")
                End If
                If File.Exists(fileStartUp + ".tr") Then
                    File.Delete(fileStartUp + ".tr")
                End If
                If File.Exists(fileStartUp + ".sq") Then
                    File.Delete(fileStartUp + ".sq")
                End If
                If File.Exists(fileStartUp + ".sr") Then
                    File.Delete(fileStartUp + ".sr")
                End If
                If File.Exists(fileStartUp + ".ro") Then
                    File.Delete(fileStartUp + ".ro")
                End If
                If File.Exists(fileStartUp + ".el") Then
                    File.Delete(fileStartUp + ".el")
                End If
            Catch ex As Exception
                ErrorReport.ShowError(ex, "Configuration.DeleteStartUpFile", "")
            End Try

        End Sub

        ''' <summary>
        ''' Picks the language from the first marker file found, in the order en, de, ru, tr, sq,
        ''' sr, ro, el. There is no .bg check, so with only a Bulgarian marker, or none, the
        ''' language stays as it was. English moves a Bulgaria country setting to the UAE and
        ''' Russian moves it to Russia; other countries are kept.
        ''' </summary>
        Private Sub SetStartUpLanguage()
            Try
                ' Azure невалиден език по подразбиране
                If File.Exists(fileStartUp + ".en") Then
                    Me.Language = TLanguage.enUS
                    If Me.Country = TCountry.Bulgaria Then
                        Me.Country = TCountry.UnitedArabEmirates
                    End If
                ElseIf File.Exists(fileStartUp + ".de") Then
                    Me.Language = TLanguage.deDeutschland
                ElseIf File.Exists(fileStartUp + ".ru") Then
                    Me.Language = TLanguage.ruRussia
                    If Me.Country = TCountry.Bulgaria Then
                        Me.Country = TCountry.Russia
                    End If
                ElseIf File.Exists(fileStartUp + ".tr") Then
                    Me.Language = TLanguage.trTurkey
                ElseIf File.Exists(fileStartUp + ".sq") Then
                    Me.Language = TLanguage.sqAlbanian
                ElseIf File.Exists(fileStartUp + ".sr") Then
                    Me.Language = TLanguage.srSerbian
                ElseIf File.Exists(fileStartUp + ".ro") Then
                    Me.Language = TLanguage.roRomanian
                ElseIf File.Exists(fileStartUp + ".el") Then
                    Me.Language = TLanguage.elGreek
                End If
            Catch ex As Exception
                ' On error the language becomes NotSpecified.
                ErrorReport.ShowError(ex, "Configuration.SetStartUpLanguage", "")
                Me.Language = TLanguage.NotSpecified
            End Try

        End Sub

        ''' <summary>
        ''' Writes a value into the in-memory table only, without touching the file or the database.
        ''' Program-level items are skipped. Database-level items go to the "Program" column when
        ''' UserID is -2 and to "Database" otherwise. User-level items go to that user's column.
        ''' </summary>
        Private Sub SaveIntoDataSetInner(ByVal Item As ConfigurationItem, ByVal Value As String, _
                                   ByVal UserID As Integer)
            Dim ColumnName As String
            Dim Row As Integer

            ColumnName = "USER_" + ActiveUserID.ToString()

            If Item.Level <> TConfigurationLevel.Program Then
                If Item.Level = TConfigurationLevel.Database Then
                    If UserID = -2 Then
                        ColumnName = "Program"
                    Else
                        ColumnName = "Database"
                    End If
                Else
                    ColumnName = GetColumnName(UserID)
                End If
                ' Find uses the DefaultView's sort key and returns -1 when no row matches. A
                ' missing row or column skips the write without any error.
                Row = dsConfig.Tables("Current").DefaultView.Find(Item.Index)
                If Row >= 0 Then
                    If dsConfig.Tables("Current").Columns.Contains(ColumnName) Then
                        dsConfig.Tables("Current").DefaultView(Row)(ColumnName) = Value
                    End If
                End If
            End If
        End Sub
#End Region

    End Class
End Namespace
