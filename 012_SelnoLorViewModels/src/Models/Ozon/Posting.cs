using System.Collections.Generic;

namespace SelnoLor.Models.Ozon
{
    /// <summary>
    /// An FBS posting as the Ozon Seller API returns it (the members the manager reads). The
    /// analytics, barcodes and financial blocks come only when the request's "with" asks for them.
    /// </summary>
    public class postingv3FbsPosting
    {
        public string posting_number;
        public string status;
        public string in_process_at;
        public postingv3Customer customer;
        public List<postingv3PostingProduct> products = new List<postingv3PostingProduct>();
        public postingv3PostingFinancialData financial_data;
    }

    public class postingv3Customer
    {
        public string name;
    }

    public class postingv3PostingProduct
    {
        public string name;
        public string offer_id;
        /// <summary>The price the product sold for, as text with a dot ("1390.0000").</summary>
        public string price;
        public double quantity;
        public long sku;
    }

    public class postingv3PostingFinancialData
    {
        public List<postingv3FinancialDataProduct> products = new List<postingv3FinancialDataProduct>();
    }

    /// <summary>What Ozon takes for a product (commission_amount) and what it pays the seller (payout).</summary>
    public class postingv3FinancialDataProduct
    {
        public double commission_amount;
        public double payout;
    }
}
