/*
 * Builds lookup tables that map each code the controller takes to a CodeInfo holding that code and
 * a display name. Most tables are filled once, the first time their class is used, from the
 * machine's culture data, from enums or from fixed lists. The tax types stay empty until InitCodes
 * picks the enum for the server's country. A key repeated in any source makes ToDictionary throw,
 * and that shows up as a TypeInitializationException on first use.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Utils.StaticExtensions.Base.Enums;
using static Telbebex.Common.CommonModule;

namespace LordeRio.Infrastructure.Models.Data
{
    /// <summary>Countries of origin by their two-letter ISO codes, with their English names.</summary>
    public static class CountryCodes
    {
        /// <summary>
        /// Several specific cultures share one region (en-US and es-US both give US), so the
        /// regions are grouped by code before ToDictionary, which would otherwise throw on the
        /// repeated key. The first region in each group supplies the name. The filter keeps only
        /// codes of two characters that start with a letter.
        /// </summary>
        public static Dictionary<string, CodeInfo> Codes { get; } = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
            .Select(c => new RegionInfo(c.Name))
            .Where(r => r.TwoLetterISORegionName.Length == 2 && char.IsLetter(r.TwoLetterISORegionName[0]))
            .GroupBy(r => r.TwoLetterISORegionName)
            .OrderBy(g => g.Key)
            .ToDictionary(g => g.Key, g => new CodeInfo { Code = g.Key, Name = g.First().EnglishName });
    }

    /// <summary>Product types by their numbers: "1" raw material, "2" finished product, "3" service.</summary>
    public static class ProductTypeCodes
    {
        /// <summary>
        /// Keys and codes are each member's number as text, not its name, and the names come from
        /// GetDescription.
        /// </summary>
        public static Dictionary<string, CodeInfo> Codes { get; } = Enum.GetValues(typeof(ProductType)).Cast<ProductType>()
            .ToDictionary(t => ((int)t).ToString(), t => new CodeInfo { Code = ((int)t).ToString(), Name = t.GetDescription() });
    }

    public static class PackagingUnitCodes
    {
        /// <summary>
        /// Unlike the other tables, this one is keyed by the enum value itself, while Code holds
        /// the member's name: PackagingUnitCode.NT gives Code "NT".
        /// </summary>
        public static Dictionary<PackagingUnitCode, CodeInfo> Codes { get; } = Enum.GetValues(typeof(PackagingUnitCode)).Cast<PackagingUnitCode>()
            .ToDictionary(u => u, u => new CodeInfo { Code = u.ToString(), Name = u.GetDescription() });
    }

    public static class UnitOfQuantityCodes
    {
        /// <summary>
        /// The code and name pairs are entered as given, and writing the same code twice would stop
        /// the table from building.
        /// </summary>
        public static Dictionary<string, CodeInfo> Codes { get; } = new[]
        {
            ("U", "Pieces/item"), ("BA", "Barrel"), ("BE", "Bundle"), ("BG", "Bag"), ("BL", "Block"), ("BX", "Box"),
            ("CA", "Can"), ("CT", "Carton"), ("DZ", "Dozen"), ("GRM", "Gram"), ("KG", "Kilogram"), ("L", "Litre"),
            ("M", "Metre"), ("M2", "Square metre"), ("M3", "Cubic metre"), ("MGM", "Milligram"), ("PA", "Packet"),
            ("PR", "Pair"), ("RO", "Roll"), ("SET", "Set"), ("TNE", "Tonne"), ("TU", "Tube"),
        }.ToDictionary(u => u.Item1, u => new CodeInfo { Code = u.Item1, Name = u.Item2 });
    }

    /// <summary>
    /// The tax types of the country the server works for, coded by their letters in their own
    /// order (a good's VAT group number is its place in this list).
    /// </summary>
    public static class TaxTypeCodes
    {
        /// <summary>
        /// Empty until InitCodes runs, so lookups made before then find nothing.
        /// </summary>
        public static Dictionary<string, CodeInfo> Codes { get; private set; } = new Dictionary<string, CodeInfo>();

        public static void InitCodes(TCountry country)
        {
            // Kenya selects TaxTypeKE, Zambia selects TaxTypeZM, and every other country falls
            // through to TaxTypeRW.
            Type taxTypes = country == TCountry.cnKenya ? typeof(TaxTypeKE) : country == TCountry.cnZambia ? typeof(TaxTypeZM) : typeof(TaxTypeRW);
            // The whole dictionary is replaced rather than filled in place, so a second call swaps
            // in the new country's set, while code still holding the earlier dictionary keeps the
            // old one. Each member's name becomes its code.
            Codes = Enum.GetValues(taxTypes).Cast<Enum>().ToDictionary(t => t.ToString(), t => new CodeInfo { Code = t.ToString(), Name = t.GetDescription() });
        }
    }

    /// <summary>The controller's result codes; "000" is success.</summary>
    public static class ApiResponseCodes
    {
        public static Dictionary<string, ApiResponseCodeValueObject> Codes { get; } = new Dictionary<string, ApiResponseCodeValueObject>
        {
            ["000"] = new ApiResponseCodeValueObject("000", "VSDC", "It is succeeded"),
            ["001"] = new ApiResponseCodeValueObject("001", "VSDC", "There is no search result"),
            ["901"] = new ApiResponseCodeValueObject("901", "VSDC", "It is not valid device"),
            ["902"] = new ApiResponseCodeValueObject("902", "VSDC", "This device is installed"),
            ["910"] = new ApiResponseCodeValueObject("910", "VSDC", "Request parameter error"),
            ["999"] = new ApiResponseCodeValueObject("999", "VSDC", "An unknown error occurred"),
        };
    }
}
