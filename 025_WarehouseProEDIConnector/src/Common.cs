using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using TelbebexUtilityCenter;
using WarehouseProEDIConnector.Models.Data.General;
using WarehouseProEDIConnector.Models.Data.XMLSerializer;

namespace WarehouseProEDIConnector
{
    /// <summary>The settings of the running import (filled by Prepare) and the state the clients and forms share.</summary>
    public static class Common
    {
        public enum EEDIName
        {
            ExternalXML,
            PlatformaOFD,
            Unknown
        }

        /// <summary>What a marking code stands for: a pack of units, one unit, or no marked good.</summary>
        public enum LabelType
        {
            Block,
            Unit,
            NonLabeled
        }

        public static SCompany MyCompany = new SCompany();
        public static SUser CurrentUser = new SUser();
        public static EEDIName SelectedEDI = EEDIName.Unknown;
        /// <summary>The operators' addresses from the settings; empty keeps the operators' own.</summary>
        public static string PlatformaAddress = string.Empty;
        public static string CRPTAddress = string.Empty;
        public static double VatPercent;
        public static int VatIndex;
        public static string ExchangeFolder = string.Empty;
        public static long SelectedObjectID;
        public static int SelectedGroupID;
        public static MIOperation SelectedOperType;
        public static bool UpdateExisitingItemNames;
        public static bool ExtendedLog;
        /// <summary>The document being processed, as read from its file.</summary>
        public static RootClass CurrentXML;

        /// <summary>The incoming folder, with a trailing separator: file names are appended to it.</summary>
        public static string ExchangeFolderIN
        {
            get { return Path.Combine(ExchangeFolder, "IN") + Path.DirectorySeparatorChar; }
        }

        /// <summary>Moves the files of the exchange subfolder into Archive/&lt;folder&gt;/&lt;date and time&gt;.</summary>
        public static void MakeArchive(string folder)
        {
            string archive = Path.Combine(ExchangeFolder, "Archive", folder, DateTime.Now.ToString("yyyyMMdd_HHmmss"));
            Directory.CreateDirectory(archive);
            foreach (string file in Directory.GetFiles(Path.Combine(ExchangeFolder, folder)))
                File.Move(file, Path.Combine(archive, Path.GetFileName(file)));
        }

        /// <summary>The object of the XML text, or null when the text is not of that type.</summary>
        public static object DeserializeXML(Type type, string xml)
        {
            try
            {
                using (var reader = new StringReader(xml))
                    return new XmlSerializer(type).Deserialize(reader);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>The Description of an enum value, else its name.</summary>
        public static string DescriptionAttr(object value)
        {
            var field = value.GetType().GetField(value.ToString());
            var attributes = field == null ? null : (DescriptionAttribute[])field.GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes != null && attributes.Length > 0 ? attributes[0].Description : value.ToString();
        }

        /// <summary>The name of the region of the code ("77"), else the code itself.</summary>
        public static string GetStateName(string code)
        {
            int number;
            if (int.TryParse(code, out number) && Enum.IsDefined(typeof(ERegionCode), number))
                return DescriptionAttr((ERegionCode)number);
            return code;
        }
    }
}
