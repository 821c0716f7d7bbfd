using System;
using System.Collections.Generic;
using System.Data;

namespace PrestaShopDataExchange
{
    public partial class PrestaShopDataExchange
    {
        /// <summary>The goods to be sent to the shop, with their texts, stock, categories and option values.</summary>
        private class Catalog
        {
            public List<Product> products = new List<Product>();
            public List<Product_Description> product_descriptions = new List<Product_Description>();
            public List<Manufacturer> manufacturers = new List<Manufacturer>();
            public List<Category> categories = new List<Category>();
            public List<Product_Option_Value> product_option_values = new List<Product_Option_Value>();
            public List<Option_Value_Description> option_value_descriptions = new List<Option_Value_Description>();
        }

        /// <summary>The shop's manufacturer of a value of the goods' manufacturer column.</summary>
        private class Manufacturer
        {
            public string group_id;
            public int prestashop_id;
        }

        /// <summary>The shop's category of a goods group.</summary>
        private class Category
        {
            public int category_id, prestashop_id;
        }

        /// <summary>A text of a good in one language.</summary>
        private class Description
        {
            public string name = "", meta_description = "", meta_keyword = "", description = "", short_description = "", tags = "";
        }

        /// <summary>Texts by the shop's language codes.</summary>
        private class Descriptions
        {
            public Dictionary<string, Description> descriptionDict = new Dictionary<string, Description>();
        }

        /// <summary>A good as the shop gets it (a row of SelectGoods' query) with its stock in the warehouse.</summary>
        private class Product
        {
            public int product_id, minimum, category_id, prestashop_id, quantity;
            public string sku, ean, manufacturer_key, taxRuleID;
            public double price, weight, discount;
            public Descriptions descriptions = new Descriptions();

            public Product(DataRow row)
            {
                product_id = Convert.ToInt32(row["product_id"]);
                sku = Convert.ToString(row["sku"]);
                ean = Convert.ToString(row["ean"]);
                manufacturer_key = Convert.ToString(row["manufacturer_key"]);
                taxRuleID = Convert.ToString(row["taxRuleID"]);
                price = Number(row, "price");
                minimum = (int)Number(row, "minimum");
                weight = Number(row, "weight");
                discount = Number(row, "discount");
                category_id = Convert.ToInt32(row["category_id"]);
                quantity = (int)Convert.ToDouble(TelbebexUtilityCenter.GlobalData.ExecuteScalar("SELECT COALESCE(SUM(Qtty), 0) FROM store WHERE GoodID = ?", product_id));
            }

            /// <summary>Gives the good's texts to each of the shop's languages.</summary>
            public void FillDescription(Product_Description productDescription)
            {
                foreach (string language in langDict.Values)
                    descriptions.descriptionDict[language] = new Description { name = productDescription.name, description = productDescription.description, short_description = productDescription.description };
            }
        }

        private class Product_Description
        {
            public int product_id;
            public string name = "", description = "";

            public Product_Description() { }

            public Product_Description(DataRow row)
            {
                product_id = Convert.ToInt32(row["product_id"]);
                name = Convert.ToString(row["name"]);
                description = Convert.ToString(row["description"]);
            }
        }

        /// <summary>The stock of a good in one option value (option_value_key, its name) of the shop's attribute group option_key.</summary>
        private class Product_Option_Value
        {
            public int product_id, option_key, quantity;
            public string option_value_key;
        }

        private class Option_Value_Description
        {
            public string option_value_key, name;
        }

        private static double Number(DataRow row, string column)
        {
            return row[column] is DBNull ? 0 : Convert.ToDouble(row[column]);
        }
    }
}
