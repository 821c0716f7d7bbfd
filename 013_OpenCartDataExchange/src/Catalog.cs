using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

namespace OpenCartDataExchange
{
    public partial class OpenCartDataExchange
    {
        /// <summary>The options, their values and the per-product stock to be written to the shop.</summary>
        private class Catalog
        {
            public List<Option> options = new List<Option>();
            public List<Option_Description> option_descriptions = new List<Option_Description>();
            public List<Option_Value> option_values = new List<Option_Value>();
            public List<Option_Value_Description> option_value_descriptions = new List<Option_Value_Description>();
            public List<Product_Option> product_options = new List<Product_Option>();
            public List<Product_Option_Value> product_option_values = new List<Product_Option_Value>();
            public List<Product> products = new List<Product>();
        }

        /// <summary>
        /// A row of the catalog: its Int32, Double and String fields take the columns of the same
        /// name; DBNull leaves a field at its default.
        /// </summary>
        private class CatalogItem
        {
            public CatalogItem(DataRow row)
            {
                foreach (FieldInfo field in GetType().GetFields())
                {
                    if (!row.Table.Columns.Contains(field.Name) || row[field.Name] is DBNull) continue;
                    if (field.FieldType == typeof(int)) field.SetValue(this, Convert.ToInt32(row[field.Name]));
                    else if (field.FieldType == typeof(double)) field.SetValue(this, Convert.ToDouble(row[field.Name]));
                    else if (field.FieldType == typeof(string)) field.SetValue(this, Convert.ToString(row[field.Name]));
                }
            }
        }

        private class Description
        {
            public string name = "";
        }

        /// <summary>One text in each of the shop's languages (by language code).</summary>
        private class Descriptions
        {
            public Dictionary<string, Description> descriptionDict = new Dictionary<string, Description>();

            public Descriptions(string name)
            {
                foreach (string key in langDict.Values)
                    descriptionDict[key] = new Description { name = name ?? "" };
            }
        }

        private class Option : CatalogItem
        {
            public int option_id, sort_order;
            public string type = "select";
            public Option(DataRow row) : base(row) { }
        }

        private class Option_Description : CatalogItem
        {
            public int option_id;
            public Descriptions descriptions;
            public Option_Description(DataRow row) : base(row) { descriptions = new Descriptions(row["name"] as string); }
        }

        /// <summary>A value of an option; its id is that of the first stock row (StoreID) of that name.</summary>
        private class Option_Value : CatalogItem
        {
            public int option_value_id, option_id, sort_order;
            public string name = "", image = "", sqlExt = "";
            public Option_Value(DataRow row) : base(row) { option_value_id = Convert.ToInt32(row["StoreID"]); }
        }

        private class Option_Value_Description : CatalogItem
        {
            public int option_value_id, option_id;
            public Descriptions descriptions;
            public Option_Value_Description(DataRow row) : base(row) { descriptions = new Descriptions(row["name"] as string); }
        }

        private class Product_Option : CatalogItem
        {
            public int product_option_id, product_id, option_id, required;
            public string option_value = "";
            public Product_Option(DataRow row) : base(row) { }
        }

        /// <summary>
        /// The stock of one option value of a product: product_id_ex is the good (GoodID), and
        /// option_value_id that of the catalog's option value of this name.
        /// </summary>
        private class Product_Option_Value : CatalogItem
        {
            public int product_option_value_id, product_option_id, product_id, product_id_ex, option_id, option_value_id, subtract = 1, points;
            public double quantity, price, weight;
            public string option_value = "", price_prefix = "+", points_prefix = "+", weight_prefix = "+";

            public Product_Option_Value(DataRow row) : base(row)
            {
                product_id_ex = Convert.ToInt32(row["GoodID"]);
                Option_Value value = catalog.option_values.Find(item => item.name == option_value);
                if (value != null) option_value_id = value.option_value_id;
            }
        }

        /// <summary>A product of the shop (the good of that ID) and its whole stock.</summary>
        private class Product : CatalogItem
        {
            public int product_id, product_id_ex;
            public double quantity;
            public Product(DataRow row) : base(row) { product_id_ex = product_id; }
        }

        /// <summary>The shop bridge's answer: result holds the rows of a SELECT.</summary>
        private class OCAnswer
        {
            public object result;
        }
    }
}
