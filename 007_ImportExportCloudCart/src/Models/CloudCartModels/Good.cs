/*
 * Flat model of one good with codes, barcodes, catalog numbers, names, measures, ten sale prices
 * and stock fields, implementing IGood. It has no element attributes, so XmlSerializer uses each
 * property name as the element name. Goods carries an array of these.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Good : IGood
    {
        public string ID { get; set; }

        public string CloudCartID { get; set; }

        public string Code { get; set; }
       
        public string BarCode1 { get; set; }
      
        public string BarCode2 { get; set; }
      
        public string BarCode3 { get; set; }

        public string Catalog1 { get; set; }
      
        public string Catalog2 { get; set; }
      
        public string Catalog3 { get; set; }
        
        public string Name { get; set; }
      
        public string Name2 { get; set; }

        public string Measure1 { get; set; }
       
        public string Measure2 { get; set; }
       
        public double Ratio { get; set; }
       
        public double PriceIn { get; set; }

        public double PriceOut1 { get; set; }

        public double PriceOut2 { get; set; }

        public double PriceOut3 { get; set; }

        public double PriceOut4 { get; set; }

        public double PriceOut5 { get; set; }

        public double PriceOut6 { get; set; }

        public double PriceOut7 { get; set; }

        public double PriceOut8 { get; set; }

        public double PriceOut9 { get; set; }

        public double PriceOut10 { get; set; }

        public double MinQtty { get; set; }

        public double NormalQtty { get; set; }

        public string Description { get; set; }

        /// <summary>
        /// Qtty is kept as text, unlike the numeric MinQtty and NormalQtty, so no number parsing
        /// happens for it during serialization.
        /// </summary>
        public string Qtty { get; set; }

        public int Type { get; set; }

        public bool IsRecipe { get; set; }

        public bool IsVeryUsed { get; set; }

        public int TaxGroup { get; set; }

        public int Deleted { get; set; }

        public int GroupID { get; set; }

        public string GoodGroupPath { get; set; }
    }
}
