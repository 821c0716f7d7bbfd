' Loads per-user and database-wide configuration into the in-memory "Current" table, writes edits
' back to the database and program configuration, and derives print, lock-date and logo settings.
' Load rebuilds the table's columns: three item columns, a program column, a database-wide column,
' then one column per row of the users table. It fills each cell from the stored configuration row
' if one exists, otherwise from the column to its left in the fallback chain, then accepts the
' result as the baseline. SaveChanges compares modified rows against that baseline and writes only
' changed cells, through SaveNode or SaveKey. The print helpers all parse the tag-delimited
' PrintController string that SavePrintController builds.
Option Explicit On
Imports System.IO
Imports Telbebex.Common
Imports Telbebex.Controls

Namespace Setup
Partial Public Class Configuration
#Region "Initialisation"

    ' key - name of configuration node
    ' value - ID in the XML tree

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Must run before SaveChanges or DiscardChanges, since both rely on the baseline set here;
    ''' SaveChanges in setup mode calls it again to rebuild after saving.
    ''' </summary>
    Public Sub Load(ByVal db As Data.Database)
        Const selectQuery As String = "SELECT ID FROM users ORDER BY ID"
        Dim reader As IDataReader = Nothing
        Dim ds As New DataSet
        Dim _index As Integer = 0

        configHash = New Hashtable
        'Data table begin
        LoadAppConfig()

        reader = Nothing
        ' Walks backwards so RemoveAt does not shift the indexes still to be visited; only the
        ' first three item columns (Index, Default, Level) survive, so user columns from an
        ' earlier load are dropped before being re-added.
        For x As Integer = dsConfig.Tables("Current").Columns.Count - 1 To 0 Step -1
            If x > 2 Then dsConfig.Tables("Current").Columns.RemoveAt(x)
        Next

        'administrator without database name 
        CheckSpecials(db)

        ' These two calls create columns 3 and 4, which the fill loop and SaveChanges treat as the
        ' program value and the database-wide value (user ID -1).
        AddColumn(GetColumnName(-2))
        AddColumn(GetColumnName(-1))
        Try
            ' Adds one column per user ID, in ascending ID order; if the query fails the error is
            ' reported and the table keeps only the columns added so far.
            reader = db.ExecuteReader(selectQuery)
            Do While reader.Read()
                AddColumn(GetColumnName(CInt(reader.Item(0).ToString())))
            Loop
        Catch e As Exception
            ErrorReport.ShowError(e, "Configuration.Load", "")
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
                reader.Dispose()
            End If
        End Try

        Try
            ' Sorting the view by UserID then Key lets DefaultView.Find below look up a (user,
            ' key) pair directly.
            ds = db.ExecuteDataset("SELECT UserID, [Key], [Value] FROM configuration ORDER BY UserID, [Key]")
            ds.Tables(0).DefaultView.Sort = "UserID,Key"
            Dim item As DataRow
            Dim itemIndex As ConfigurationItem
            Dim foundIndex As Integer
            For Each item In dsConfig.Tables("Current").Rows
                itemIndex.Index = CStr(item("Index"))
                itemIndex.Default = CStr(IIf(IsDBNull(item("Default")), "", item("Default")))
                itemIndex.Level = CType(item("Level"), TConfigurationLevel)
                ' The program value comes from the configuration node, and the database value
                ' starts as a copy of it, so with no stored row both show the program setting.
                item("Program") = GetNode(itemIndex)
                item("Database") = item("Program")
                ' Column 4 is looked up under user ID -1; every later column is first seeded with
                ' the database value, then overwritten if that user has a stored row.
                For x As Integer = 4 To dsConfig.Tables("Current").Columns.Count - 1
                    _index = -1
                    If x > 4 Then
                        ' The user ID follows a five-character prefix in the column name, e.g.
                        ' "USER_12" gives 12.
                        _index = CInt(dsConfig.Tables("Current").Columns.Item(x).ColumnName.Substring(5))
                        item.Item(x) = item("Database")
                    End If
                    ' The stored key is CFGKeyName followed by the item's Index; a miss returns -1
                    ' and leaves the fallback value in place.
                    foundIndex = ds.Tables(0).DefaultView.Find(New Object() {_index, CFGKeyName & item("Index")})
                    If foundIndex >= 0 Then
                        item.Item(x) = ds.Tables(0).DefaultView.Item(foundIndex).Item(2)
                    End If
                Next
            Next
            If ds IsNot Nothing Then ds.Dispose()

        Catch ex As Exception
            If ds IsNot Nothing Then ds.Dispose()
            ErrorReport.ShowError(ex, "Configuration.Load", "")
        End Try
        ' Accepting here makes the loaded values the baseline, so they do not appear as Modified
        ' rows and RejectChanges returns to them.
        dsConfig.Tables("Current").AcceptChanges()
        dsConfig.Tables("Current").DefaultView.Sort = "Index"

        ' Serialization is pointed at the active user and database, so ActiveUserID and the
        ' database settings must be set before Load.
        Common.Serialization.SerializationFolder = CommonModule.GetApplicationDataPath()
        Common.Serialization.SerializationIndex = ActiveUserID
        Common.Serialization.DatabaseName = GetDatabaseNameOnly()
        Common.Serialization.IsSerializationEnabled = Me.Serialization

        ElementStatePersistency.FolderIndex = ActiveUserID.ToString()
    End Sub

    ''' <summary>
    ''' Type 0 is file-based: the name is taken from the path, e.g. "Shop.mdb" gives "Shop"; other
    ''' types use DatabaseName as is.
    ''' </summary>
    Private Function GetDatabaseNameOnly() As String
        Select Case DatabaseType
            Case 0
                Return Path.GetFileNameWithoutExtension(DatabasePath)
            Case Else
                Return DatabaseName
        End Select
    End Function

    ''' <summary>
    ''' Reverts every cell to the values accepted at the last Load or SaveChanges.
    ''' </summary>
    Public Sub DiscardChanges()
        If dsConfig.HasChanges Then dsConfig.RejectChanges()
    End Sub

    ''' <summary>
    ''' With a locked workstation, a positive workstation object ID wins; zero or less falls back to
    ''' the active user's mapping, which is also the result when not locked.
    ''' </summary>
    Public Function GetObjectID(Optional ByRef DatabaseApplication As Data.Database = Nothing, Optional ByVal isWorkStationLocked As Boolean = False) As Integer
        If isWorkStationLocked Then
            Dim workStationObjId = GetWorkStationLockedObjectID(DatabaseApplication)
            Return If(workStationObjId > 0, workStationObjId, GetObjectInner(ActiveUserID, cfgItem.UsersByObjects))
        End If
        Return GetObjectInner(ActiveUserID, cfgItem.UsersByObjects)
    End Function

    Public Function SetObjectID(ByVal ObjectId As Integer) As Boolean
        Return SetObjectInner(ActiveUserID, ObjectId, cfgItem.UsersByObjects)
    End Function

    Public Function GetObjectID(ByVal UserID As Integer) As Integer
        Return GetObjectInner(UserID, cfgItem.UsersByObjects)
    End Function

    Public Function SetObjectID(ByVal UserID As Integer, ByVal ObjectId As Integer) As Boolean
        Return SetObjectInner(UserID, ObjectId, cfgItem.UsersByObjects)
    End Function

    Public Function GetObjectRegID() As Integer
        Return GetObjectInner(ActiveUserID, cfgItem.UsersByRegObjects)
    End Function

    Public Function SetObjectregID(ByVal ObjectId As Integer) As Boolean
        Return SetObjectInner(ActiveUserID, ObjectId, cfgItem.UsersByRegObjects)
    End Function

    Public Function GetObjectRegID(ByVal UserID As Integer) As Integer
        Return GetObjectInner(UserID, cfgItem.UsersByRegObjects)
    End Function

    Public Function SetObjectregID(ByVal UserID As Integer, ByVal ObjectId As Integer) As Boolean
        Return SetObjectInner(UserID, ObjectId, cfgItem.UsersByRegObjects)
    End Function

    ''' <summary>
    ''' Reads the copy count stored for a printer inside an operation's block of PrintController,
    ''' e.g. for type 5 and "&lt;5&gt;&lt;Printer1&gt;2&lt;/Printer1&gt;&lt;/5&gt;" the outer cut
    ''' yields "&lt;Printer1&gt;2&lt;/Printer1&gt;" and the inner cut yields "2".
    ''' </summary>
    Public Function GetPrinterCopies(OperationType As CommonModule.TOperType, PrinterName As String) As Integer
        Try
            ' An empty string is replaced by the default layout and written back to
            ' PrintController, so the call can change configuration.
            If PrintController.Trim() = String.Empty Then PrintController = DefaultPrintController()
            Dim copyCount As String = PrintController
            ' IndexOf returns -1 when the tag is absent, so index1 becomes 2 and exceeds index2
            ' (-1), which sends the method to return 0.
            Dim index1 As Integer = copyCount.IndexOf("<" & CInt(OperationType).ToString() & ">") + 3 ' 3 - длина тега <>
            Dim index2 As Integer = copyCount.IndexOf("</" & CInt(OperationType).ToString() & ">")

            If index1 <= index2 Then
                copyCount = copyCount.Substring(index1, index2 - index1)
            Else
                Return 0
            End If

            ' The offset skips the printer name plus the two bracket characters, e.g. "<Printer1>"
            ' at position 0 gives index1 = 10.
            index1 = copyCount.IndexOf("<" & CStr(PrinterName) & ">") + PrinterName.Length + 2 ' 2 - длина тега <>
            index2 = copyCount.IndexOf("</" & CStr(PrinterName) & ">")

            If index1 <= index2 Then
                copyCount = copyCount.Substring(index1, index2 - index1)
            Else
                Return 0
            End If

            Return CInt(copyCount)
        Catch e As Exception
            ErrorReport.ShowError(e, "Configuration.GetPrinterCopies", "")
            ' Any failure, including a non-numeric count, is reported and yields 0.
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' The N-day modes count today as the first day, so ThreeDays returns today minus two days; an
    ''' unknown mode returns Nothing, which for a Date is its default value.
    ''' </summary>
    Public Function GetOperationsLockDate() As Date
        Select Case OperationsLockMode
            Case EnumLockModes.Today : Return Date.Now.Date
            Case EnumLockModes.Yesterday : Return Date.Now.Date.AddDays(-1)
            Case EnumLockModes.ThreeDays : Return Date.Now.Date.AddDays(-2)
            Case EnumLockModes.FiveDays : Return Date.Now.Date.AddDays(-4)
            Case EnumLockModes.SevenDays : Return Date.Now.Date.AddDays(-6)
            Case EnumLockModes.FifteenDays : Return Date.Now.Date.AddDays(-14)
            Case EnumLockModes.ThisWeek
                ' Week numbering starts on Monday with the week containing 1 January as week 1,
                ' matching how GetFirstDayOfAWeek counts, so the result is the Monday of the
                ' current week.
                Dim workWeek As Integer = Globalization.CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(Date.Now, Globalization.CalendarWeekRule.FirstDay, DayOfWeek.Monday)
                Return GetFirstDayOfAWeek(workWeek, Date.Now.Year)
            Case EnumLockModes.ThisMonth : Return New Date(Date.Now.Year, Date.Now.Month, 1)
            Case EnumLockModes.ThisYear : Return New Date(Date.Now.Year, 1, 1)
            Case Else : Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Finds the Monday on or before 1 January, then adds whole weeks; e.g. 1 January 2025 is a
    ''' Wednesday, Weekday gives 3, the start is 30 December 2024, and week 2 gives 6 January 2025.
    ''' </summary>
    Private Function GetFirstDayOfAWeek(ByVal workWeek As Integer, ByVal intYear As Integer, Optional ByVal dayOffset As Integer = 0) As Date
        Dim firstJan As Date

        ' Week numbers outside 1 to 53 or a year of zero or less return Nothing, the default Date.
        If workWeek > 53 Or workWeek < 1 Then
            Return Nothing
        ElseIf intYear <= 0 Then
            Return Nothing
        End If

        ' get day of week

        Dim weekDayNumber As Integer = Weekday(New Date(intYear, 1, 1), FirstDayOfWeek.Monday)

        'Select day before week start
        firstJan = DateAdd("d", -1 * weekDayNumber + 1, "01/01/" & intYear)

        If workWeek > 52 Then
            If dayOffset > 0 Then
                workWeek = 1
                dayOffset -= 1
                intYear += 1
            End If
        End If
        ' add workdays
        Return firstJan.AddDays(((workWeek - 1) * 7) + dayOffset)
    End Function

    ''' <summary>
    ''' Same two-step cut as GetPrinterCopies, but the inner tag is Value and a single space is
    ''' returned when either tag is missing or parsing fails.
    ''' </summary>
    Public Function GetExcelDocument(OperationType As CommonModule.TOperType) As String
        Try
            Dim copyCount As String = PrintController
            Dim index1 As Integer = copyCount.IndexOf("<" & CInt(OperationType).ToString() & ">") + 3 ' 3 - длина тега <>
            Dim index2 As Integer = copyCount.IndexOf("</" & CInt(OperationType).ToString() & ">")

            If index1 <= index2 Then
                copyCount = copyCount.Substring(index1, index2 - index1)
            Else
                Return " "
            End If

            ' The offset is the length of "Value" plus two brackets, so it lands just past
            ' "<Value>".
            index1 = copyCount.IndexOf("<Value>") + "Value".Length + 2 ' 2 - длина тега <>
            index2 = copyCount.IndexOf("</Value>")

            If index1 <= index2 Then
                copyCount = copyCount.Substring(index1, index2 - index1)
            Else
                Return " "
            End If


            Return copyCount
        Catch e As Exception
            ErrorReport.ShowError(e, "Configuration.GetExcelDocument", "")
            Return " "
        End Try
    End Function

    ''' <summary>
    ''' Same parsing as GetExcelDocument with the CustomRpt tag; a single space signals that nothing
    ''' was found.
    ''' </summary>
    Public Function GetCrystalReportDocument(operType As CommonModule.TOperType) As String
        Try
            Dim copyCount As String = PrintController
            Dim index1 As Integer = copyCount.IndexOf("<" & CInt(operType).ToString() & ">") + 3 ' 3 - длина тега <>
            Dim index2 As Integer = copyCount.IndexOf("</" & CInt(operType).ToString() & ">")

            If index1 <= index2 Then
                copyCount = copyCount.Substring(index1, index2 - index1)
            Else
                Return " "
            End If

            index1 = copyCount.IndexOf("<CustomRpt>") + "CustomRpt".Length + 2 ' 2 - длина тега <>
            index2 = copyCount.IndexOf("</CustomRpt>")

            If index1 <= index2 Then
                copyCount = copyCount.Substring(index1, index2 - index1)
            Else
                Return " "
            End If

            Return copyCount
        Catch e As Exception
            ErrorReport.ShowError(e, "Configuration.GetCrystalReportDocument", "")
            Return " "
        End Try
    End Function

    ''' <summary>
    ''' Serialises the grid into PrintController as one block per row, e.g. columns OperName,
    ''' OperType, Printer, Value and row ("Sale", 5, 2, "x") give
    ''' "&lt;5&gt;&lt;Printer&gt;2&lt;/Printer&gt;&lt;Value&gt;x&lt;/Value&gt;&lt;/5&gt;"; OperName
    ''' is never written.
    ''' </summary>
    Public Function SavePrintController(ByVal PrintTable As DataTable) As Boolean
        Dim PrintSQLTable As New System.Text.StringBuilder
        Try
            If PrintTable.TableName <> "PrintControl" Then Return False
            ' At least three columns guarantee that the OperType column and the last column are
            ' different, so Case 1 and the closing case cannot coincide.
            If (PrintTable.Columns.Count < 3) Or (PrintTable.Rows.Count < 1) Then Return False

            If PrintTable.Columns(0).ColumnName <> "OperName" Then Return False
            If PrintTable.Columns(1).ColumnName <> "OperType" Then Return False

            For Row As Integer = 0 To PrintTable.Rows.Count - 1
                For compCol As Integer = 1 To PrintTable.Columns.Count - 1
                    Select Case compCol
                        Case 1 'OperType
                            PrintSQLTable = PrintSQLTable.Append("<")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Rows(Row)(compCol))
                            PrintSQLTable = PrintSQLTable.Append(">")
                        ' The last column also closes the row's OperType tag, which is what the
                        ' readers' "</type>" search depends on.
                        Case PrintTable.Columns.Count - 1 'Значение пользователя
                            PrintSQLTable = PrintSQLTable.Append("<")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Columns(compCol).ColumnName)
                            PrintSQLTable = PrintSQLTable.Append(">")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Rows(Row)(compCol))
                            PrintSQLTable = PrintSQLTable.Append("</")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Columns(compCol).ColumnName)
                            PrintSQLTable = PrintSQLTable.Append(">")

                            PrintSQLTable = PrintSQLTable.Append("</")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Rows(Row)(1))
                            PrintSQLTable = PrintSQLTable.Append(">")
                        Case Else
                            PrintSQLTable = PrintSQLTable.Append("<")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Columns(compCol).ColumnName)
                            PrintSQLTable = PrintSQLTable.Append(">")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Rows(Row)(compCol))
                            PrintSQLTable = PrintSQLTable.Append("</")
                            PrintSQLTable = PrintSQLTable.Append(PrintTable.Columns(compCol).ColumnName)
                            PrintSQLTable = PrintSQLTable.Append(">")
                    End Select
                Next
            Next

            ' PrintController is replaced only after every row is built; on failure the previous
            ' value stays.
            PrintController = PrintSQLTable.ToString()
        Catch e As Exception
            ErrorReport.ShowError(e, "Configuration.SavePrintController", "")
            Return False
        End Try
        Return True
    End Function

#Region "Save changes"

    ''' <summary>
    ''' Writes only cells whose current value differs from the baseline set by Load; does nothing
    ''' when no row is Modified.
    ''' </summary>
    Public Sub SaveChanges(ByVal db As Data.Database)
        ' GetChanges returns a separate copy, so the source table still has to be accepted after
        ' saving.
        Dim changes As DataTable = dsConfig.Tables("Current").GetChanges(DataRowState.Modified)
        Dim column As Integer = 0
        Dim itemIndex As ConfigurationItem
        Dim progress As Integer = 0
        If changes IsNot Nothing Then
            ' Setup mode saves the program, database and every user column and then reloads;
            ' otherwise only the database column and the active user's column are saved.
            If m_setupMode Then
                CommonModule.SetMDIPercent(0)
                For Each row As DataRow In changes.Rows
                    progress += 1
                    ' The counter is incremented before skipping, so the progress percentage still
                    ' reaches 100.
                    If row("Index") = 0 Then Continue For 'Database changed
                    For column = 3 To changes.Columns.Count - 1
                        If row.Item(column, DataRowVersion.Original) <> row.Item(column, DataRowVersion.Current) Then
                            itemIndex.Index = row("Index").ToString()
                            itemIndex.Default = row("Default").ToString()
                            itemIndex.Level = CType(row("Level"), Configuration.TConfigurationLevel)
                            Select Case changes.Columns(column).ColumnName
                                Case "Program"
                                    ' For database-level items the program value is forced to the
                                    ' database value before SaveNode, so both stay equal;
                                    ' changes.Rows(progress - 1) is the row being processed.
                                    If itemIndex.Level = TConfigurationLevel.Database AndAlso row(column).ToString() <> changes.Rows(progress - 1)("Database").ToString() Then row(column) = changes.Rows(progress - 1)("Database").ToString()
                                    SaveNode(itemIndex, row(column).ToString())
                                Case "Database"
                                    ' The database-wide value is stored under user ID -1, the same
                                    ' ID Load looks up for column 4.
                                    SaveKey(db, -1, (CFGKeyName & itemIndex.Index).ToString(), row(column).ToString())
                                Case Else
                                    ' User columns take the ID after the five-character prefix, as
                                    ' in Load.
                                    SaveKey(db, CInt(changes.Columns(column).ColumnName.Substring(5)), (CFGKeyName & itemIndex.Index).ToString(), row(column).ToString())
                            End Select
                        End If
                    Next
                    ' e.g. the 3rd of 12 changed rows sets 25 percent.
                    CommonModule.SetMDIPercent(progress / changes.Rows.Count * 100)
                Next
                changes.Dispose()
                ' Accepting on the source table stops these edits from being reported again by a
                ' later GetChanges.
                dsConfig.Tables("Current").AcceptChanges()
                ' These keys are removed after saving, and any delete errors are ignored, so
                ' values written to them above are gone before the reload.
                Try
                    If m_setupMode Then
                        db.ExecuteNonQuery("DELETE FROM configuration WHERE [key] = ?", "configkey90") 'TELBEBEX.EXE MDI Percent
                        db.ExecuteNonQuery("DELETE FROM configuration WHERE [key] = ?", "configkey7") ' GetPrinterRef -> configkey7, GetPrinterRefSec -> configkey30
                        db.ExecuteNonQuery("DELETE FROM configuration WHERE [key] = ?", "configkey86") ' MSODBC.udl
                        db.ExecuteNonQuery("DELETE FROM configuration WHERE [key] = ?", "configkey46") ' DB_SCRIPT_TYPE
                        db.ExecuteNonQuery("DELETE FROM configuration WHERE [key] = ?", "configkey3") 'SELLER CODES
                    End If
                Catch ex As Exception
                End Try
                ' Reloading rebuilds columns and values from what was just stored.
                Load(db)
                CommonModule.SetMDIPercent(-1)
            Else
                ' Rows whose Index is 0 are not skipped in this branch, unlike setup mode.
                For Each r As DataRow In changes.Rows
                    If r.Item("Database", DataRowVersion.Original) <> r.Item("Database", DataRowVersion.Current) Then
                        itemIndex.Index = r("Index").ToString()
                        itemIndex.Default = r("Default").ToString()
                        itemIndex.Level = CType(r("Level"), Configuration.TConfigurationLevel)
                        SaveKey(db, -1, (CFGKeyName & itemIndex.Index).ToString(), r("Database").ToString())
                    End If
                    ' The active user may have no column, e.g. when the user was added after Load,
                    ' in which case only the database value is saved.
                    If changes.Columns.Contains("USER_" & ActiveUserID.ToString()) Then
                        If r("USER_" & ActiveUserID.ToString(), DataRowVersion.Original) <> r("USER_" & ActiveUserID.ToString(), DataRowVersion.Current) Then
                            itemIndex.Index = r("Index").ToString()
                            itemIndex.Default = r("Default").ToString()
                            itemIndex.Level = CType(r("Level"), Configuration.TConfigurationLevel)
                            SaveKey(db, CInt(changes.Columns("USER_" & ActiveUserID.ToString()).ColumnName.Substring(5)), (CFGKeyName & itemIndex.Index).ToString(), r("USER_" & ActiveUserID.ToString()).ToString())
                        End If
                    End If
                Next
                changes.Dispose()
                dsConfig.Tables("Current").AcceptChanges()
            End If
        End If
    End Sub

#End Region

#Region "Clone Settings"

    ''' <summary>
    ''' Copies every row's value from the source user's column to the destination's; the rows become
    ''' Modified, so the copy is written only by a later SaveChanges.
    ''' </summary>
    Public Sub Clone(ByVal srcUserID As Integer, ByVal destUserID As Integer)
        Dim destColumn As String = GetColumnName(destUserID)
        Dim srcColumn As String = GetColumnName(srcUserID)

        For Each rw As DataRow In dsConfig.Tables("Current").Rows
            rw(destColumn) = rw(srcColumn)
        Next
    End Sub
    ''' <summary>
    ''' Resets a column to each item's Default; for user IDs above zero, database-level items take
    ''' the database value instead, while IDs of zero or below get plain defaults.
    ''' </summary>
    Public Sub SetDefault(ByVal srcUserID As Integer)
        Dim destColumn As String = GetColumnName(srcUserID)

        For Each rw As DataRow In dsConfig.Tables("Current").Rows
            rw.Item(destColumn) = rw.Item("Default")
            If srcUserID > 0 AndAlso CByte(rw.Item("Level").ToString) = Configuration.TConfigurationLevel.Database Then rw.Item(destColumn) = rw.Item("Database")
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Search order is culture-specific JPG, culture-specific BMP, generic JPG, generic BMP, e.g.
    ''' under ru-RU "LOGO_RU.JPG" is tried first; an empty string means no logo file exists.
    ''' </summary>
    Public Function LogoName() As String
        Dim AppLogo As String = Path.Combine(ApplicationPath, "LOGO_" & CultureAbbreviation() & ".JPG")
        If File.Exists(AppLogo) Then Return AppLogo
        AppLogo = Path.Combine(ApplicationPath, "LOGO_" & CultureAbbreviation() & ".BMP")
        If File.Exists(AppLogo) Then Return AppLogo
        AppLogo = Path.Combine(ApplicationPath, "LOGO.JPG")
        If File.Exists(AppLogo) Then Return AppLogo
        AppLogo = Path.Combine(ApplicationPath, "LOGO.BMP")
        If File.Exists(AppLogo) Then Return AppLogo
        Return ""
    End Function

    ''' <summary>
    ''' Returns the whole box when there is no logo, it cannot be loaded, or it does not fit;
    ''' otherwise a box of the logo's size centred in it.
    ''' </summary>
    Public Function LogoFieldSize(ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer) As System.Drawing.Rectangle
        Dim picLogo As Drawing.Bitmap = Nothing

        Dim pW As Integer, pH As Integer
        Dim lName As String
        lName = LogoName()
        If lName = String.Empty Then Return New Drawing.Rectangle(Left, Top, Width, Height)
        Dim ImageSize As Drawing.Rectangle
        Try
            picLogo = CType(Drawing.Bitmap.FromFile(lName), Drawing.Bitmap)
            ' Pixels divided by dots per inch times 1440 give twips, e.g. 150 pixels at 96 dpi
            ' gives 2250, so the box arguments are compared in twips.
            pH = CInt(picLogo.Height / picLogo.VerticalResolution * 1440)
            pW = CInt(picLogo.Width / picLogo.HorizontalResolution * 1440)
            If pW > Width Or pH > Height Then Return New Drawing.Rectangle(Left, Top, Width, Height)
            ImageSize = New System.Drawing.Rectangle
            ImageSize.Width = pW
            ImageSize.Height = pH
            ' Centring splits the spare space evenly, e.g. a width of 6000 and a logo 4500 wide
            ' from Left 100 gives X = 850.
            ImageSize.X = CInt(Left + (Width - pW) / 2)
            ImageSize.Y = CInt(Top + (Height - pH) / 2)
            Return ImageSize
        Catch
            Return New Drawing.Rectangle(Left, Top, Width, Height)
        Finally
            ' Disposing releases the file opened by FromFile.
            If picLogo IsNot Nothing Then picLogo.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Maps the current UI culture to the two-letter code used in logo file names; Zulu reuses the
    ''' English code.
    ''' </summary>
    Public Function CultureAbbreviation(Optional ByVal isUsedForCultureInfo As Boolean = False) As String
        Select Case Globalization.CultureInfo.CurrentUICulture.Name

            Case "en-US"
                Return "EN"
            Case "zu-ZA"
                Return "EN" 'english mnemonic for Zulu language
            Case "de-DE"
                Return "DE"
            Case "ru-RU"
                Return "RU"
            Case "tr-TR"
                Return "TR"
            Case "sq-AL"
                Return "SQ"
            Case "sr-Latn-CS"
                Return "SR"
            Case "ro-RO"
                Return "RO"
            Case "el-GR"
                Return "EL"
            Case "es-ES"
                Return "ES"
            Case "hy-AM"
                Return "HY"
            Case "ka-GE"
                Return "KA"
            Case "pl-PL"
                Return "PL"
            Case "uk-UA"
                Return "UK"
            Case "lv-LV"
                Return "LV"
            Case "fi-FI"
                Return "FI"
            Case "ar-DZ"
                Return "AR"
            Case "tk-TM"
                Return "TK"

            ' Any culture not listed falls back to "BG".
            Case Else
                Return "BG"
        End Select
    End Function

#End Region

End Class
End Namespace
