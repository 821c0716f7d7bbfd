/*
 * Declares the record types that the exchange reads and writes: one plain type per CSV row, and a
 * List subclass for each. WriteListObject picks the file letter and field layout from the list's
 * type name, so the names Clients, Articles, Stocks and Sales are part of how output is formatted.
 * Sale is a struct and the others are classes, and every field is a string written or parsed as it
 * stands.
 */
using System.Collections.Generic;
using TelbebexUtilityCenter;

namespace ImportExportNAV
{
    public partial class ImportExportNAV : DeviceServer
    {
        /// <summary>
        /// SelectClients leaves GPS1, GPS2 and Seasonal unset, so WriteListObject writes them as
        /// empty fields.
        /// </summary>
        private class Client
        {
            public string DisctributorNo;
            public string ContactNo;
            public string Name;
            public string Settlement;
            public string Address;
            public string EIKBULSTAT;
            public string GPS1;
            public string GPS2;
            public string Seasonal;
            public string Description;
            public string CrossReferenceNo;
        }

        private class Clients : List<Client>
        {
        }

        private class Article
        {
            public string DistributorNo;
            public string ItemNo;
            public string Barcode;
            public string Name;
            public string Measure;
            public string QtyDistributor;
        }

        private class Articles : List<Article>
        {
        }

        /// <summary>
        /// ItemNoDistr and ItemNoNAV both receive the same item code in SelectStocks.
        /// </summary>
        private class Stock
        {
            public string DistributorNo;
            public string Date;
            public string ItemNoDistr;
            public string ItemNoNAV;
            public string Quantity;
        }

        private class Stocks : List<Stock>
        {
        }

        /// <summary>
        /// A value type: SelectSales fills a local copy and adds it, so the list holds its own copy
        /// of each line.
        /// </summary>
        private struct Sale
        {
            public string DistributorNo;
            public string ContactNoDistr;
            public string ContactNoNAV;
            public string DocumentNo;
            public string ActualShipmentDate;
            public string LineTotal;
            public string LineNo;
            public string ItemNoDistr;
            public string ItemNoNAV;
            public string Quantity;
            public string Amount;
            public string Status;
            public string ImportedOn;
            public string ImportedFileName;
            public string ForOrderNo;
        }

        private class Sales : List<Sale>
        {
        }

        /// <summary>
        /// The fields follow columns 0 to 24 of an order row in this order; ParseOrders reads them
        /// by index.
        /// </summary>
        private class Order
        {
            public string DistributorNo;
            public string ContactNoDistr;
            public string ContactNoNAV;
            public string Name;
            public string Settlement;
            public string Address;
            public string GPS1;
            public string GPS2;
            public string EIKBULSTAT;
            public string CompanyName;
            public string OrderNo;
            public string OrderDate;
            public string RequestedShipmentDate;
            public string LineTotal;
            public string LineNo;
            public string ItemNoDistr;
            public string ItemNoNAV;
            public string ItemName;
            public string QtyDistr;
            public string Measure;
            public string Status;
            public string SalesPersonName;
            public string SalesPersonPhone;
            public string ExportedOn;
            public string ExportedFileName;
        }

        private class Orders : List<Order>
        {
        }

        /// <summary>
        /// Settings read by PopulateINI. The constructor sets every string to empty and creates the
        /// list, so DistributorNo can test for an empty value and Item lines can be appended
        /// without null checks.
        /// </summary>
        public class IniInfo
        {
            public string DistributorNo;
            public List<string> itemCodesList;
            public string Server;
            public string Port;
            public string User;
            public string Password;

            public IniInfo()
            {
                itemCodesList = new List<string>();
                DistributorNo = "";
                Server = "";
                Port = "";
                User = "";
                Password = "";
            }
        }
    }
}
