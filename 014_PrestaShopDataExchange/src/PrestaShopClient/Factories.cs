/*
 * Converts entity objects to and from the web service's XML by reflection over their public
 * fields, and moves them over HTTP for one resource per factory subclass. Each factory method
 * builds a path or query, Execute sends it with the key as Basic credentials and parses the reply,
 * and XmlMapper.Read turns each entity element into a T. Writes go the other way, through
 * XmlMapper.Write inside a prestashop root. A factory keeps only its base URL, account and two tag
 * names, all set at construction, so its calls need no fixed order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Xml.Linq;
using PrestaShopDataExchange.PrestaShopClient.Entities;

namespace PrestaShopDataExchange.PrestaShopClient
{
    /// <summary>
    /// Entities as the web service's XML: each public field an element of its name (numbers in the
    /// invariant form), a LanguageList as language elements with their id, a list as elements named
    /// by its items' type, a class as its fields; null fields are left out.
    /// </summary>
    public static class XmlMapper
    {
        /// <summary>
        /// Output follows the runtime type of item, not the declared one. A list names each child
        /// after its item's runtime class, so a List&lt;order_row&gt; gives order_row elements.
        /// Numbers are written in the invariant culture, so 12.5 becomes "12.5" on any machine.
        /// </summary>
        public static XElement Write(object item, string name)
        {
            var element = new XElement(name);
            foreach (FieldInfo field in item.GetType().GetFields())
            {
                object value = field.GetValue(item);
                if (value == null) continue;
                if (value is LanguageList texts)
                    element.Add(new XElement(field.Name, texts.Select(t => new XElement("language", new XAttribute("id", t.id), t.Value ?? ""))));
                else if (value is TextValue text)
                    element.Add(new XElement(field.Name, text.value ?? ""));
                else if (value is IList list)
                    element.Add(new XElement(field.Name, list.Cast<object>().Select(i => Write(i, i.GetType().Name))));
                else if (value is string || value.GetType().IsValueType)
                    element.Add(new XElement(field.Name, Convert.ToString(value, CultureInfo.InvariantCulture)));
                else
                    element.Add(Write(value, field.Name));
            }
            return element;
        }

        /// <summary>
        /// The type needs a public parameterless constructor. Elements with no public field of the
        /// same name are ignored, and fields with no element keep their initial values.
        /// </summary>
        public static object Read(XElement element, Type type)
        {
            object item = Activator.CreateInstance(type);
            foreach (XElement child in element.Elements())
            {
                FieldInfo field = type.GetField(child.Name.LocalName);
                if (field == null) continue;
                // A nullable field is handled by its underlying type, so a long? field reads "7"
                // as 7 through the value-type branch below.
                Type fieldType = Nullable.GetUnderlyingType(field.FieldType) ?? field.FieldType;
                if (fieldType == typeof(LanguageList))
                {
                    var texts = new LanguageList();
                    // A language element without an id attribute gets id 0.
                    texts.AddRange(child.Elements("language").Select(l => new Entities.AuxEntities.language((long?)l.Attribute("id") ?? 0, l.Value)));
                    field.SetValue(item, texts);
                }
                else if (fieldType == typeof(TextValue))
                    field.SetValue(item, (TextValue)child.Value);
                else if (typeof(IList).IsAssignableFrom(fieldType))
                {
                    var list = (IList)Activator.CreateInstance(fieldType);
                    // The field's list type must be generic; its first type argument decides how
                    // each child is read, whatever the child's tag.
                    Type itemType = fieldType.GetGenericArguments()[0];
                    foreach (XElement entry in child.Elements())
                        list.Add(Read(entry, itemType));
                    field.SetValue(item, list);
                }
                else if (fieldType == typeof(string))
                    field.SetValue(item, child.Value);
                else if (fieldType.IsValueType)
                {
                    // Blank text leaves the field at its default instead of failing the
                    // conversion; for a long? field that default is null.
                    if (child.Value.Trim().Length > 0)
                        field.SetValue(item, Convert.ChangeType(child.Value.Trim(), fieldType, CultureInfo.InvariantCulture));
                }
                else
                    field.SetValue(item, Read(child, fieldType));
            }
            return item;
        }
    }
}

namespace PrestaShopDataExchange.PrestaShopClient.Factories
{
    /// <summary>
    /// One resource of the PrestaShop web service at baseUrl (…/api), with the web-service key as
    /// the account (HTTP Basic, empty password): the entities read (display=full, filter[field]=[value],
    /// sort=[field_ASC]), added (several in one POST), updated (PUT) and deleted.
    /// </summary>
    public class RestSharpFactory<T> where T : new()
    {
        /// <summary>
        /// resource is both the URL segment and the wrapper tag of list replies; element is the tag
        /// of one entity.
        /// </summary>
        private readonly string baseUrl, account, resource, element;

        protected RestSharpFactory(string baseUrl, string account, string secretKey, string resource, string element)
        {
            // Trailing slashes are cut so exactly one slash joins the base and the resource.
            this.baseUrl = baseUrl.TrimEnd('/');
            this.account = account;
            this.resource = resource;
            this.element = element;
        }

        public T Get(long id)
        {
            // A single-entity reply holds the entity directly under the root; a reply without it
            // passes null to Read, which then throws.
            return (T)XmlMapper.Read(Execute("GET", "/" + id, null).Element(element), typeof(T));
        }

        public List<T> GetAll()
        {
            // With no filter, sort or limit, only display=full is sent, so every entity comes back
            // with all its fields in one request.
            return GetByFilter(null, null, null);
        }

        /// <summary>
        /// For filter {"current_state":"1"} and sort "id_ASC" the query becomes
        /// "?display=full&amp;filter[current_state]=[1]&amp;sort=[id_ASC]". Only the filter values
        /// are escaped, so keys, sort and limit must already be URL-safe.
        /// </summary>
        public List<T> GetByFilter(Dictionary<string, string> filter, string sort, string limit)
        {
            string query = "?display=full";
            foreach (var condition in filter ?? new Dictionary<string, string>())
                query += "&filter[" + condition.Key + "]=[" + Uri.EscapeDataString(condition.Value) + "]";
            if (!string.IsNullOrEmpty(sort)) query += "&sort=[" + sort + "]";
            if (!string.IsNullOrEmpty(limit)) query += "&limit=" + limit;
            return Execute("GET", query, null).Element(resource).Elements(element).Select(e => (T)XmlMapper.Read(e, typeof(T))).ToList();
        }

        public List<long> GetIds()
        {
            // No display parameter is sent and only each element's id attribute is read; an
            // element without one makes the cast throw.
            return Execute("GET", "", null).Element(resource).Elements(element).Select(e => (long)e.Attribute("id")).ToList();
        }

        public T Add(T entity)
        {
            // The added entity is the first element of the reply; a reply with none makes the
            // index throw.
            return AddList(new List<T> { entity })[0];
        }

        public List<T> AddList(List<T> entities)
        {
            // All entities go in one POST under one root, and the reply's entity elements are read
            // back in order, so values the shop assigns, such as ids, come from the result and not
            // from the input objects.
            XElement added = Execute("POST", "", new XElement("prestashop", entities.Select(e => XmlMapper.Write(e, element))));
            return added.Elements(element).Select(e => (T)XmlMapper.Read(e, typeof(T))).ToList();
        }

        public void Update(T entity)
        {
            Execute("PUT", "/" + Id(entity), new XElement("prestashop", XmlMapper.Write(entity, element)));
        }

        public void Delete(T entity)
        {
            Execute("DELETE", "/" + Id(entity), null);
        }

        private static long Id(T entity)
        {
            // T must have a public field named id, or this throws. Its value is converted to long
            // whatever its numeric type, and a null id becomes 0.
            return Convert.ToInt64(typeof(T).GetField("id").GetValue(entity));
        }

        private XElement Execute(string method, string path, XElement body)
        {
            // path is empty or starts with "/" or "?", so Get(5) on the products factory requests
            // baseUrl + "/products/5".
            var request = (HttpWebRequest)WebRequest.Create(baseUrl + "/" + resource + path);
            request.Method = method;
            // Only the account is encoded, followed by a colon for an empty password; for account
            // "KEY" the header is "Basic " plus the base64 of "KEY:".
            request.Headers[HttpRequestHeader.Authorization] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(account + ":"));
            if (body != null)
            {
                // XDocument.ToString leaves out the XML declaration, so the body is the bare
                // prestashop element in UTF-8.
                byte[] data = Encoding.UTF8.GetBytes(new XDocument(body).ToString());
                request.ContentType = "text/xml; charset=utf-8";
                using (Stream stream = request.GetRequestStream())
                    stream.Write(data, 0, data.Length);
            }
            // GetResponse throws WebException for error status codes, so a failed request reaches
            // the caller as an exception and nothing is parsed.
            using (var response = (HttpWebResponse)request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
            {
                string text = reader.ReadToEnd();
                // An empty body becomes an empty prestashop element, so callers that read its
                // children find none instead of hitting a parse error.
                return text.Length == 0 ? new XElement("prestashop") : XElement.Parse(text);
            }
        }
    }

    /// <summary>
    /// Each subclass fixes the resource and element names for one entity type. The base constructor
    /// is protected, so factories can only be created through these subclasses.
    /// </summary>
    public class ProductFactory : RestSharpFactory<product> { public ProductFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "products", "product") { } }
    public class TagFactory : RestSharpFactory<tag> { public TagFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "tags", "tag") { } }
    public class taxFactory : RestSharpFactory<tax> { public taxFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "taxes", "tax") { } }
    public class TaxRuleFactory : RestSharpFactory<tax_rule> { public TaxRuleFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "tax_rules", "tax_rule") { } }
    public class ProductOptionValueFactory : RestSharpFactory<product_option_value> { public ProductOptionValueFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "product_option_values", "product_option_value") { } }
    public class StockAvailableFactory : RestSharpFactory<stock_available> { public StockAvailableFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "stock_availables", "stock_available") { } }
    public class CombinationFactory : RestSharpFactory<combination> { public CombinationFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "combinations", "combination") { } }
    public class SpecificPriceFactory : RestSharpFactory<specific_price> { public SpecificPriceFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "specific_prices", "specific_price") { } }
    public class OrderFactory : RestSharpFactory<order> { public OrderFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "orders", "order") { } }
    public class CustomerFactory : RestSharpFactory<customer> { public CustomerFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "customers", "customer") { } }
    public class AddressFactory : RestSharpFactory<address> { public AddressFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "addresses", "address") { } }
    public class CategoryFactory : RestSharpFactory<category> { public CategoryFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "categories", "category") { } }
    public class LanguageFactory : RestSharpFactory<language> { public LanguageFactory(string baseUrl, string account, string secretKey) : base(baseUrl, account, secretKey, "languages", "language") { } }
}

namespace PrestaShopDataExchange.PrestaShopClient.PrestaShopConnector.Authenticators.OAuth.Extensions
{
    public static class StringExtensions
    {
        /// <summary>True for null, empty or white space only.</summary>
        public static bool IsNullOrBlank(this string value)
        {
            return string.IsNullOrWhiteSpace(value);
        }
    }
}
