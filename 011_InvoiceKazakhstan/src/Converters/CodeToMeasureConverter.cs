/*
 * Maps measurement-unit codes to short Russian unit names and back for WPF bindings. Each
 * direction first checks a small hard-coded table, then the shared
 * SessionDataManagerFacade.measureCodes dictionary (code to name). Only after that does it query
 * the InvoiceKZMeasureUnits table through GlobalData.WHPro.dbApp, and it stores a hit in that
 * dictionary. Both directions write to the same cache, so a name that ConvertBack cached first is
 * what Convert later shows for that code.
 */
using System;
using System.Linq;
using System.Windows.Data;
using InvoiceKazakhstan.Facades;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Converters
{
    public class CodeToMeasureConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            string result = string.Empty;
            if (value != null)
            {
                switch (value.ToString())
                {
                    case "796":
                        result = "шт.";
                        break;
                    case "166":
                        result = "кг.";
                        break;
                    case "868":
                        result = "бут.";
                        break;
                    case "112":
                        result = "л.";
                        break;
                    case "006":
                        result = "м.";
                        break;
                }
                // Codes outside the table go to the cache and then to the database. If both miss,
                // TryGetValue has already set result to null, so Convert returns null rather than
                // an empty string.
                if (string.IsNullOrEmpty(result))
                {
                    if (SessionDataManagerFacade.measureCodes.TryGetValue(value.ToString(), out result) == false)
                    {
                        object retval = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select NameRu From InvoiceKZMeasureUnits where Code = ?", value.ToString());
                        if (retval != null)
                        {
                            result = retval.ToString().Trim();
                            // Caches the trimmed NameRu under the code, so later bindings of the
                            // same code skip the query.
                            SessionDataManagerFacade.measureCodes.Add(value.ToString(), result);
                        }
                    }
                }
            }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            string result = string.Empty;
            if (value != null)
            {
                // Matching is case-insensitive through ToLower, and each unit is accepted with or
                // without its trailing dot. "см" and the set variants map to codes that Convert's
                // own table does not list, so converting those codes forward goes through the
                // cache or the database.
                switch (value.ToString().ToLower())
                {
                    case "кг.":
                    case "кг":
                        result = "166";
                        break;
                    case "шт.":
                    case "шт":
                        result = "796";
                        break;
                    case "бут.":
                    case "бут":
                        result = "868";
                        break;
                    case "л.":
                    case "л":
                        result = "112";
                        break;
                    case "м.":
                    case "м":
                        result = "006";
                        break;
                    case "см.":
                    case "см":
                        result = "004";
                        break;
                    case "комплект.":
                    case "комплект":
                    case "компл,":
                    case "компл.":
                    case "п/к-т":
                    case "м/к-т":
                        result = "839";
                        break;
                    default: break;
                }

                if (string.IsNullOrEmpty(result))
                {
                    try
                    {
                        // This reverse lookup compares the untouched input text with the cached
                        // names. A miss gives a default pair whose Key is null, which triggers the
                        // database query.
                        result = SessionDataManagerFacade.measureCodes.FirstOrDefault(i => i.Value == value.ToString()).Key ?? null;
                        if (result == null)
                        {
                            // The query uses a normalised name: lowercased, then stripped of dots
                            // and then of commas at both ends. For example, "Упак." becomes
                            // "упак".
                            object res = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select Code From InvoiceKZMeasureUnits where NameRu = ?", value.ToString().ToLower().Trim(new char[] { '.' }).Trim(new char[] { ',' }));
                            if (res != null)
                            {
                                result = res.ToString().Trim();
                                // The original text is cached, not the trimmed form. If the code
                                // is already cached under another name, that name is kept.
                                if (!SessionDataManagerFacade.measureCodes.ContainsKey(result))
                                    SessionDataManagerFacade.measureCodes.Add(result, value.ToString());
                            }
                            else
                            {
                                // A name the database does not know is logged and converts to an
                                // empty code.
                                SessionDataManagerFacade.WriteLog(String.Format("Measure to emptycode({0})", value));
                                result = string.Empty;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any failure during the lookup, such as one from the database call, is
                        // logged together with the input text and also yields an empty code.
                        SessionDataManagerFacade.WriteLog(String.Format("Measure to code({0})\n", value) + ex.Message);
                        result = string.Empty;
                    }
                }
            }
            return result;
        }




    }
}
