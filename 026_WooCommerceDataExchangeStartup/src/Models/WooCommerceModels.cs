using System.Collections.Generic;
using Newtonsoft.Json;

namespace WooCommerceDataExchange.Models
{
    /// <summary>The shop's system status; environment.home_url names the site.</summary>
    public class SystemStatusModel
    {
        public SystemStatusEnvironmentModel environment;
    }

    public class SystemStatusEnvironmentModel
    {
        public string home_url;
    }

    /// <summary>A product or a variation of the shop (WooCommerce REST products).</summary>
    public class ProductModel
    {
        [JsonProperty("id")] public int ID;
        [JsonProperty("name")] public string Name;
        public string type;
        public string status;
        public string sku;
        public string price;
        public string regular_price;
        public string sale_price;
        public bool @virtual;
        public string description;
        public string short_description;
        public string weight;
        public string tax_status;
        public string catalog_visibility;
        public bool reviews_allowed;
        public bool manage_stock;
        public int? stock_quantity;
        public string stock_status;
        public string backorders;
        public List<CategoryIDsModel> categories = new List<CategoryIDsModel>();
        public List<int> variations = new List<int>();
        public List<AttributeModel> attributes = new List<AttributeModel>();
    }

    /// <summary>An attribute of a variation: the option it takes.</summary>
    public class AttributeModel
    {
        [JsonProperty("option")] public string Option;
    }

    /// <summary>A product category of the shop (0 parent: a top category).</summary>
    public class CategoryModel
    {
        [JsonProperty("id")] public int ID;
        [JsonProperty("name")] public string Name;
        public int parent;
    }

    /// <summary>A category a product is in.</summary>
    public class CategoryIDsModel
    {
        [JsonProperty("id")] public int ID;
    }

    /// <summary>The body of a batch request: the records to update.</summary>
    public class BatchListModel<T>
    {
        public List<T> update;
    }

    /// <summary>What a batch update changes in a product; what is not set stays as it is.</summary>
    public class BatchProductUpdateModel
    {
        [JsonProperty("id")] public int ID;
        public string name;
        public List<CategoryIDsModel> categories;
        public string description;
        public string short_description;
        public string regular_price;
        public string sale_price;
        public int? stock_quantity;
        public string stock_status;
        public string status;
    }

    public class BatchCategoryUpdateModel
    {
        [JsonProperty("id")] public int ID;
        public string name;
    }

    /// <summary>The shop's error answer, e.g. term_exists or product_invalid_sku with the existing record's ID.</summary>
    public class ErrorMessageModel
    {
        public string code;
        public string message;
        public ErrorDataModel data;
    }

    public class ErrorDataModel
    {
        public int resource_id;
    }

    /// <summary>An order of the shop with its buyer and lines.</summary>
    public class OrderModel
    {
        [JsonProperty("id")] public int ID;
        public string number;
        public string status;
        public string date_created;
        public string shipping_total;
        public OrderBillingModel billing;
        public List<OrderItemsModel> line_items = new List<OrderItemsModel>();
    }

    public class OrderStatusModel
    {
        public string status;
    }

    public class OrderBillingModel
    {
        public string first_name;
        public string last_name;
        public string company;
        public string address_1;
        public string address_2;
        public string city;
        public string state;
        public string postcode;
        public string email;
        public string phone;
    }

    public class OrderItemsModel
    {
        public int product_id;
        public int? variation_id;
        public string sku;
        public string name;
        public string price;
        public int quantity;
        public string subtotal;
        public List<MetaDataCollectionModel> meta_data = new List<MetaDataCollectionModel>();
    }

    /// <summary>A meta entry of an order line; a discount plug-in keeps its discount in value.</summary>
    public class MetaDataCollectionModel
    {
        public object value;
    }

    public class MetaDataValueModel
    {
        public List<MetaDataValueDetailsModel> Details;
        public double OriginalPrice;
    }

    public class MetaDataValueDetailsModel
    {
        public string DiscountType;
        public string DiscountValue;
    }
}
