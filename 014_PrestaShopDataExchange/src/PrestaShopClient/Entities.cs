/*
 * Plain data classes for the PrestaShop resources: each top-level class carries a resource's ids
 * and values, text in several languages goes into LanguageList, and each associations object lists
 * entries from AuxEntities. The AuxEntities classes reuse the names category, tag,
 * product_option_value and language but hold only an id, or for language an id and a text, so a
 * product or combination refers to a category, tag or option value by its id alone.
 */
using System.Collections.Generic;

// The PrestaShop web service's resources as the server reads and writes them: each public field is
// the element of its name (XmlMapper), null ones are left out.
namespace PrestaShopDataExchange.PrestaShopClient.Entities
{
    /// <summary>A text in several languages: language elements with their id.</summary>
    public class LanguageList : List<AuxEntities.language>
    {
        /// <summary>The text of the first language.</summary>
        public string value => Count > 0 ? this[0].Value : null;
    }

    /// <summary>A plain text element (a tag's name).</summary>
    public class TextValue
    {
        /// <summary>
        /// The text itself; through the implicit operator below, a string can be assigned to
        /// tag.name directly, so tag.name = "red" stores a TextValue whose value is "red".
        /// </summary>
        public string value;

        public static implicit operator TextValue(string text)
        {
            return new TextValue { value = text };
        }
    }

    public class product
    {
        /// <summary>
        /// These ids are nullable and stay null until set; position_in_category and the decimal
        /// fields below are not nullable, so they always hold a value, 0 when unset.
        /// </summary>
        public long? id, id_manufacturer, id_supplier, id_category_default, id_shop_default, id_tax_rules_group, minimal_quantity;
        public long position_in_category;
        public int? show_price, available_for_order, active, state, quantity_discount;
        public decimal price, wholesale_price, ecotax, weight;
        public string ean13, upc, reference, supplier_reference, location, unity, redirect_type, available_date, condition, visibility, date_add, date_upd;
        /// <summary>
        /// Each language field starts as an empty list, so AddName and AddLinkRewrite can append at
        /// once; on an empty list LanguageList.value gives null.
        /// </summary>
        public LanguageList name = new LanguageList(), link_rewrite = new LanguageList(), meta_title = new LanguageList(), meta_description = new LanguageList(),
            meta_keywords = new LanguageList(), description = new LanguageList(), description_short = new LanguageList();
        public ProductAssociations associations = new ProductAssociations();

        /// <summary>
        /// Appends without checking the language id: adding the same language twice keeps both
        /// entries, and LanguageList.value returns whichever was added first.
        /// </summary>
        public void AddName(AuxEntities.language text)
        {
            name.Add(text);
        }

        public void AddLinkRewrite(AuxEntities.language text)
        {
            link_rewrite.Add(text);
        }
    }

    public class ProductAssociations
    {
        public List<AuxEntities.category> categories = new List<AuxEntities.category>();
        public List<AuxEntities.tag> tags = new List<AuxEntities.tag>();
    }

    public class tag
    {
        public long? id, id_lang;
        /// <summary>
        /// A tag has a single text rather than a LanguageList; id_lang says which language that
        /// text is in.
        /// </summary>
        public TextValue name;
    }

    public class tax
    {
        public long? id;
        public decimal rate;
        public int? active;
        public LanguageList name = new LanguageList();
    }

    public class tax_rule
    {
        public long? id, id_tax_rules_group, id_country, id_tax;
    }

    /// <summary>A value of an attribute group (e.g. a lot of the group "Lot").</summary>
    public class product_option_value
    {
        public long? id, id_attribute_group;
        public LanguageList name = new LanguageList();
    }

    public class stock_available
    {
        public long? id, id_product, id_product_attribute, id_shop;
        /// <summary>
        /// Not nullable, so a stock row that is never given a quantity holds 0.
        /// </summary>
        public int quantity;
    }

    public class combination
    {
        public long? id, id_product, minimal_quantity;
        public int? default_on;
        public decimal price, wholesale_price, ecotax;
        /// <summary>
        /// location starts as an empty string, while ean13 and reference start as null.
        /// </summary>
        public string location = "", ean13, reference;
        public CombinationAssociations associations = new CombinationAssociations();

        /// <summary>The combination's id, as its stock rows name it.</summary>
        public long? id_product_attribute => id;
    }

    public class CombinationAssociations
    {
        public List<AuxEntities.product_option_value> product_option_values = new List<AuxEntities.product_option_value>();
    }

    public class specific_price
    {
        /// <summary>
        /// Every field except the decimals and reduction_type is nullable and starts as null, so
        /// only the ids that are set carry a value.
        /// </summary>
        public long? id, id_product, id_shop, id_shop_group, id_cart, id_currency, id_country, id_group, id_customer, from_quantity;
        public int? reduction_tax;
        public decimal price, reduction;
        public string reduction_type;
    }

    public class order
    {
        public long? id, id_customer, id_address_delivery, current_state;
        public string module, reference;
        public OrderAssociations associations = new OrderAssociations();
    }

    public class OrderAssociations
    {
        public List<order_row> order_rows = new List<order_row>();
    }

    public class order_row
    {
        public long? id, product_id, product_attribute_id;
        /// <summary>
        /// product_quantity is a plain int, so an order row without a quantity holds 0.
        /// </summary>
        public int product_quantity;
        public decimal unit_price_tax_incl, unit_price_tax_excl;
    }

    public class customer
    {
        public long? id;
        public string email, passwd, company, firstname, lastname;
    }

    public class address
    {
        public long? id, id_customer;
        public string address1, address2, vat_number, firstname, lastname, company, city;
    }

    public class category
    {
        /// <summary>
        /// Unlike the other resources, a category's id and id_parent are plain longs, so an unset
        /// one is 0 rather than null.
        /// </summary>
        public long id, id_parent;
        public LanguageList name = new LanguageList(), description = new LanguageList(), meta_description = new LanguageList();
    }

    public class language
    {
        public long? id;
        public string iso_code;
    }
}

namespace PrestaShopDataExchange.PrestaShopClient.Entities.AuxEntities
{
    /// <summary>A category a product is in (associations).</summary>
    public class category
    {
        /// <summary>
        /// Holds only the id of a top-level category; the second constructor builds the reference
        /// from that id in one step.
        /// </summary>
        public long id;
        public category() { }
        public category(long id) { this.id = id; }
    }

    /// <summary>A tag of a product (associations).</summary>
    public class tag
    {
        public long id;
        public tag() { }
        public tag(long id) { this.id = id; }
    }

    /// <summary>An attribute value a combination is made of (associations).</summary>
    public class product_option_value
    {
        /// <summary>
        /// Only the id of a top-level product_option_value, which in turn carries the attribute
        /// group and names.
        /// </summary>
        public long id;
    }

    /// <summary>The text of one language: language id="…".</summary>
    public class language
    {
        /// <summary>
        /// id is the language's id and Value the text in that language; LanguageList.value reads
        /// Value from the first entry.
        /// </summary>
        public long id;
        public string Value;
        public language() { }
        public language(long id, string value) { this.id = id; Value = value; }
    }
}
