' Holds two helpers of the setup configuration: one that turns the configured Country into a
' two-letter code, and one that creates a new database from a DatabaseInfo. The second wraps
' creation in a busy state and a progress display, reports failures to the user, and hands back
' Nothing instead of throwing.
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Controls
Imports Telbebex.Controls.MIMessageBox
Imports Telbebex.Controls.MIMessageBox.MIMessageBoxButtons
Imports Telbebex.Controls.MIMessageBox.MIMessageBoxIcon
Imports Telbebex.Data
Imports Telbebex.Resources

Namespace Setup
Partial Public Class Configuration

#Region "'' Delo"
    ''' <summary>
    ''' Reads the instance's Country and returns a fixed two-letter code for it; countries not
    ''' listed in the Select yield an empty string.
    ''' </summary>
    Public Function ActiveCountryAbbreviation() As String
        Dim CountryAbbreviation = String.Empty
        Select Case Country
            Case TCountry.Armenia
                CountryAbbreviation = "AM"
            Case TCountry.Australia
                CountryAbbreviation = "AU"
            Case TCountry.Azerbaijan
                CountryAbbreviation = "AZ"

            Case TCountry.Bahrein
                CountryAbbreviation = "BH"
            Case TCountry.Belorus
                CountryAbbreviation = "BY"
            Case TCountry.Bulgaria
                CountryAbbreviation = "BG"

            Case TCountry.Canada
                CountryAbbreviation = "CA"
            Case TCountry.Cuba
                CountryAbbreviation = "CU"
            Case TCountry.Cyprus
                CountryAbbreviation = "CY"

            Case TCountry.Finland
                CountryAbbreviation = "FI"

            Case TCountry.Georgia
                CountryAbbreviation = "GE"
            Case TCountry.Germany
                CountryAbbreviation = "DE"
            Case TCountry.Greece
                ' Some codes are not the usual two-letter country form, for example EL here, RA
                ' for Argentina, SP for Spain and UE for UEmirates, so callers comparing against
                ' standard codes must allow for them.
                CountryAbbreviation = "EL"

            Case TCountry.Ireland
                CountryAbbreviation = "IE"

            Case TCountry.Kazahstan
                CountryAbbreviation = "KZ"
            Case TCountry.Kenya
                CountryAbbreviation = "KE"
            Case TCountry.Kuwait
                CountryAbbreviation = "KW"

            Case TCountry.Kyrgyzstan
                CountryAbbreviation = "KG"
            Case TCountry.Latvia
                CountryAbbreviation = "LV"
            Case TCountry.Malawi
                CountryAbbreviation = "MW"
            Case TCountry.Malta
                CountryAbbreviation = "MT"

            Case TCountry.Mexico
                CountryAbbreviation = "MX"
            Case TCountry.Moldova
                CountryAbbreviation = "MD"
            Case TCountry.Namibia
                CountryAbbreviation = "NA"
            Case TCountry.Nigeria
                CountryAbbreviation = "NG"
            Case TCountry.Oman
                CountryAbbreviation = "OM"
            Case TCountry.Poland
                CountryAbbreviation = "PL"

            Case TCountry.Romania
                CountryAbbreviation = "RO"
            Case TCountry.Russia
                CountryAbbreviation = "RU"
            Case TCountry.Argentina
                CountryAbbreviation = "RA"

            Case TCountry.Saudi_Arabia
                CountryAbbreviation = "SA"
            Case TCountry.Spain
                CountryAbbreviation = "SP"
            Case TCountry.Tanzania
                CountryAbbreviation = "TZ"
            Case TCountry.Turkmenistan
                CountryAbbreviation = "TM"

            Case TCountry.USA
                CountryAbbreviation = "US"
            ' TCountry.SA maps to ZA, while Saudi_Arabia maps to SA.
            Case TCountry.SA
                CountryAbbreviation = "ZA"

            Case TCountry.Turkey
                CountryAbbreviation = "TR"

            Case TCountry.Zambia
                CountryAbbreviation = "ZM"
            Case TCountry.Zimbabwe
                CountryAbbreviation = "ZW"
            Case TCountry.UEmirates
                CountryAbbreviation = "UE"
            Case TCountry.Uganda
                CountryAbbreviation = "UG"
            Case TCountry.UK
                CountryAbbreviation = "UK"

            Case TCountry.GB
                CountryAbbreviation = "GB"

            ' CS returns the same "US" as USA, so the code alone cannot tell these two apart.
            Case TCountry.CS
                CountryAbbreviation = "US"

            Case TCountry.Uzbekistan
                CountryAbbreviation = "UZ"
        End Select
        ' Stays String.Empty when Country matches no Case, for example an enum value added later.
        Return CountryAbbreviation
    End Function

    ''' <summary>
    ''' New base
    ''' </summary>
    ''' <param name="details">DatabaseInfo</param>
    ''' <param name="isRegulation18">True if 1/8 regulation is made</param>
    ''' <returns>database</returns>
    Public Function CreateNewDatabase(ByVal details As DatabaseInfo, ByVal isRegulation18 As Boolean) As Database
        ' Stays Nothing when the name check fails or creation throws, so Nothing is the only
        ' failure signal the caller gets.
        Dim Db As Database = Nothing
        ' A null or empty name skips everything, including the busy and progress calls, and
        ' returns Nothing at once.
        If Not String.IsNullOrEmpty(details.DatabaseName) Then
            Try
                Busy(True)
                SetMDIPercent(0)
                Db = DatabaseFactory.CreateNewDatabase(details, isRegulation18, False)
                ' Runs only after creation succeeded; if it throws, the catches below discard Db,
                ' so a partly set-up database is never returned.
                NewbaseLotsMethod(Db)
                SetMDIPercent(100)
            Catch f As IO.IOException
                Db = Nothing
                MIMessageBox.Show(Dictionary.GetResource("strDatabaseAlreadyInUse"), Dictionary.GetResource("strNewBaseError"), OK, Warning)
            Catch ex As Exception
                Db = Nothing
                ' Any other exception goes to the error report, tagged with the label
                ' "btnNewBase_Click".
                ErrorReport.ShowError(ex, "btnNewBase_Click", Dictionary.GetResource("strNewBaseError"))
            Finally
                ' Runs on success and failure alike, so the progress display is reset to -1 and
                ' the busy state is cleared even after an error.
                SetMDIPercent(-1)
                Busy(False)
            End Try
        End If
        Return Db
    End Function

#End Region

End Class
End Namespace
