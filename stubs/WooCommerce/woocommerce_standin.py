#!/usr/bin/env python3
"""Stand-in for a WooCommerce shop's REST API (wp-json/wc/v3) that part 026 calls.

Each site is a folder of the data folder, named by the first part of the address's path
(http://127.0.0.1:PORT/<site>/wp-json/wc/v3/...). It holds:
  keys         "consumer_key:consumer_secret", the REST key that Basic authentication must give
  store.json   the site's categories, products (variations are products with a parent_id) and
               orders, written after each change
Routes: GET system_status; GET and POST products/categories, POST products/categories/batch;
GET and POST products, products/<id>/variations; POST products/batch and
products/<id>/variations/batch; GET and POST orders, PUT orders/<id>. Lists take page and per_page
(10 by default, at most 100), orders also status, and answer X-WP-Total and X-WP-TotalPages.
Errors as the shop gives them: 400 term_exists (a category of that name under that parent) and
400 product_invalid_sku (a product or variation with that SKU), with data.resource_id; 404 for an
unknown record; 401 without the site's key.
Usage: woocommerce_standin.py PORT DATA_FOLDER   (listens on 127.0.0.1)
"""
import base64, json, math, os, re, sys, threading
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlparse, parse_qs

DATA = sys.argv[2]
LOCK = threading.Lock()
SITES = {}
PRODUCT_FIELDS = ("name", "type", "status", "sku", "regular_price", "sale_price", "virtual", "description", "short_description", "weight",
                  "tax_status", "catalog_visibility", "reviews_allowed", "manage_stock", "stock_quantity", "stock_status", "backorders", "attributes")


def load(site):
    if site not in SITES:
        file = os.path.join(DATA, site, "store.json")
        SITES[site] = json.load(open(file)) if os.path.exists(file) else {"next_id": 1, "categories": [], "products": [], "orders": []}
    return SITES[site]


def save(site):
    with open(os.path.join(DATA, site, "store.json"), "w") as f:
        json.dump(SITES[site], f, ensure_ascii=False)


def new_id(store):
    store["next_id"] += 1
    return store["next_id"] - 1


def error(code, message, resource_id=None, status=400):
    data = {"status": status}
    if resource_id is not None:
        data["resource_id"] = resource_id
    return status, {"code": code, "message": message, "data": data}


def set_product(store, product, body):
    """Writes the fields of a create or update body into a product; the price follows the regular and sale prices."""
    for field in PRODUCT_FIELDS:
        if field in body:
            product[field] = body[field]
    if "categories" in body:
        product["categories"] = [{"id": c["id"], "name": next((k["name"] for k in store["categories"] if k["id"] == c["id"]), "")} for c in body["categories"]]
    product["price"] = product.get("sale_price") or product.get("regular_price") or ""
    if product.get("manage_stock") and product.get("stock_quantity") is not None and "stock_status" not in body:
        product["stock_status"] = "instock" if product["stock_quantity"] > 0 else "outofstock"


def create_product(store, body, parent_id=0):
    sku = body.get("sku") or ""
    clash = next((p for p in store["products"] if sku and p.get("sku") == sku), None)
    if clash:
        return error("product_invalid_sku", "Invalid or duplicated SKU.", clash["id"])
    product = {"id": new_id(store), "parent_id": parent_id, "type": "variation" if parent_id else "simple", "status": "publish", "sku": sku,
               "name": "", "regular_price": "", "sale_price": "", "stock_quantity": None, "stock_status": "instock", "categories": [], "attributes": []}
    set_product(store, product, body)
    store["products"].append(product)
    return 201, shown(store, product)


def shown(store, product):
    return dict(product, variations=[p["id"] for p in store["products"] if p["parent_id"] == product["id"]])


def batch(store, items, find, apply):
    done = []
    for item in items:
        record = find(item.get("id"))
        if record is None:
            done.append({"id": item.get("id"), "error": {"code": "woocommerce_rest_invalid_id", "message": "Invalid ID.", "data": {"status": 400}}})
        else:
            apply(record, item)
            done.append(record)
    return 200, {"update": done}


def create_order(store, body):
    items = []
    for line in body.get("line_items", []):
        product = next((p for p in store["products"] if p["id"] == (line.get("variation_id") or line.get("product_id"))), None)
        if product is None:
            return error("woocommerce_rest_invalid_product_id", "Invalid product ID.")
        price = float(line.get("price", product["price"] or 0))
        quantity = int(line.get("quantity", 1))
        items.append({"id": len(items) + 1, "product_id": product["parent_id"] or product["id"], "variation_id": product["id"] if product["parent_id"] else 0,
                      "name": line.get("name", product["name"]), "sku": product.get("sku", ""), "quantity": quantity, "price": price,
                      "subtotal": "%.2f" % float(line.get("subtotal", price * quantity)), "total": "%.2f" % (price * quantity), "meta_data": line.get("meta_data", [])})
    order_id = new_id(store)
    order = {"id": order_id, "number": str(order_id), "status": body.get("status", "pending"), "date_created": datetime.now().strftime("%Y-%m-%dT%H:%M:%S"),
             "shipping_total": "%.2f" % sum(float(s.get("total", 0)) for s in body.get("shipping_lines", [])), "billing": body.get("billing", {}), "line_items": items}
    store["orders"].append(order)
    return 201, order


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body, headers=()):
        data = json.dumps(body, ensure_ascii=False).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json; charset=UTF-8")
        for name, value in headers:
            self.send_header(name, value)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def handle_request(self, method):
        url = urlparse(self.path)
        m = re.fullmatch(r"/([\w.-]+)/wp-json/wc/v3/(.+?)/?", url.path)
        body = self.rfile.read(int(self.headers.get("Content-Length", 0) or 0))
        if not m or not os.path.isdir(os.path.join(DATA, m.group(1))):
            return self.answer(404, {"code": "rest_no_route", "message": "No route was found.", "data": {"status": 404}})
        site, route = m.groups()
        with open(os.path.join(DATA, site, "keys")) as f:
            key = base64.b64encode(f.read().strip().encode()).decode()
        if self.headers.get("Authorization") != "Basic " + key:
            return self.answer(401, {"code": "woocommerce_rest_cannot_view", "message": "Sorry, you cannot list resources.", "data": {"status": 401}})
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        with LOCK:
            store = load(site)
            status, result = self.route(store, site, method, route, json.loads(body or b"{}"), query)
            if method != "GET" and status < 300:
                save(site)
        if isinstance(result, list):
            per_page = min(int(query.get("per_page", 10)), 100)
            page = int(query.get("page", 1))
            pages = math.ceil(len(result) / per_page)
            return self.answer(200, result[(page - 1) * per_page:page * per_page], [("X-WP-Total", str(len(result))), ("X-WP-TotalPages", str(pages))])
        self.answer(status, result)

    def route(self, store, site, method, route, body, query):
        products = {p["id"]: p for p in store["products"]}
        categories = {c["id"]: c for c in store["categories"]}
        if (method, route) == ("GET", "system_status"):
            return 200, {"environment": {"home_url": "http://%s/%s" % (self.headers.get("Host"), site)}}
        if route == "products/categories":
            if method == "GET":
                return 200, sorted(store["categories"], key=lambda c: c["id"])
            parent = int(body.get("parent", 0))
            clash = next((c for c in store["categories"] if c["name"] == body.get("name") and c["parent"] == parent), None)
            if clash:
                return error("term_exists", "A term with the name provided already exists with this parent.", clash["id"])
            category = {"id": new_id(store), "name": body.get("name", ""), "parent": parent}
            store["categories"].append(category)
            return 201, category
        if (method, route) == ("POST", "products/categories/batch"):
            return batch(store, body.get("update", []), categories.get, lambda c, item: c.update(name=item.get("name", c["name"])))
        if route == "products":
            if method == "GET":
                return 200, [shown(store, p) for p in store["products"] if not p["parent_id"]]
            return create_product(store, body)
        if (method, route) == ("POST", "products/batch"):
            parents = {i: p for i, p in products.items() if not p["parent_id"]}
            return batch(store, body.get("update", []), parents.get, lambda p, item: set_product(store, p, item))
        m = re.fullmatch(r"products/(\d+)/variations(/batch)?", route)
        if m and int(m.group(1)) in products:
            parent_id = int(m.group(1))
            variations = {i: p for i, p in products.items() if p["parent_id"] == parent_id}
            if m.group(2):
                return batch(store, body.get("update", []), variations.get, lambda p, item: set_product(store, p, item))
            if method == "GET":
                return 200, list(variations.values())
            return create_product(store, body, parent_id)
        if route == "orders":
            if method == "GET":
                wanted = query.get("status", "any").split(",")
                return 200, [o for o in store["orders"] if "any" in wanted or o["status"] in wanted]
            return create_order(store, body)
        m = re.fullmatch(r"orders/(\d+)", route)
        order = next((o for o in store["orders"] if m and o["id"] == int(m.group(1))), None)
        if order is not None and method == "PUT":
            order["status"] = body.get("status", order["status"])
            return 200, order
        if order is not None:
            return 200, order
        return error("woocommerce_rest_invalid_id", "Invalid ID.", status=404)

    def do_GET(self):
        self.handle_request("GET")

    def do_POST(self):
        self.handle_request("POST")

    def do_PUT(self):
        self.handle_request("PUT")

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
