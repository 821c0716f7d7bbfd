#!/usr/bin/env python3
"""Stand-in for a CloudCart online shop's exchange with the warehouse, which part 007 calls with
form POSTs (identifier, password and start_index, last_sync or xml) answered in XML.

A shop is the first part of the path, http://127.0.0.1:PORT/<shop>/warehousepro/<request>, and is
kept in DATA_FOLDER/<shop>.json:
  compare_by   "Barcode" or "SKU": how the warehouse matches the shop's products (BarCode1, BarCode2)
  products     the products: CloudCartID (the shop's ID), ID (the warehouse's, once known), the
               Good fields (Code, BarCode1, Name, PriceOut1, GoodGroupPath ...), Qtty, Price,
               DiscountPrice
  orders       the orders as Operation fields (DocumentNumber, DocumentUniqueCode, PartnerID, Date in
               seconds since 1970, IsValid, OrderStatus, Customer, Billing_address ...); a line of
               OperationItems names its product by ProductID (a CloudCartID)
Requests:
  products           the page of 500 products from start_index (<Goods>)
  orders             the orders of Date last_sync or later (<Data><Operations>); a line's GoodID is
                     its product's warehouse ID, or CCART-<CloudCartID> while it has none
  upload-products    <Goods>: each good updates the product of its warehouse ID, else of its
                     barcode (compare_by), else is added as a new product
  upload-quantities  <Store>: quantity and prices of the products of the items' warehouse IDs
  sync-ids           <SyncIds>: the warehouse ID of each product
An upload comes in batches from one with IsFirst to one with IsLast; a batch of an upload not
started is refused. Uploads are answered <Message><text/><status>Success|Error</status></Message>.
Usage: cloudcart_standin.py PORT DATA_FOLDER   (listens on 127.0.0.1)
"""
import json, os, re, sys, threading, xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs

DATA = sys.argv[2]
PAGE = 500
GOOD_TEXTS = ("ID", "Code", "BarCode1", "BarCode2", "BarCode3", "Catalog1", "Catalog2", "Catalog3", "Name", "Name2",
              "Measure1", "Measure2", "Description", "GoodGroupPath")
GOOD_NUMBERS = ("Ratio", "PriceIn", *("PriceOut%d" % n for n in range(1, 11)), "MinQtty", "NormalQtty")
lock = threading.Lock()


def element(tag, value):
    e = ET.Element(tag)
    if isinstance(value, dict):
        for key, item in value.items():
            e.append(element(key, item))
    elif isinstance(value, list):
        for item in value:
            e.append(element(tag[:-1], item))
    else:
        e.text = "true" if value is True else "false" if value is False else str(value)
    return e


def fields(node):
    return {child.tag: child.text or "" for child in node}


def message(text, ok=True):
    return element("Message", {"text": text, "status": "Success" if ok else "Error"})


class Shop:
    def __init__(self, name):
        self.file = os.path.join(DATA, name + ".json")
        self.data = {"compare_by": "Barcode", "products": [], "orders": []}
        if os.path.exists(self.file):
            with open(self.file, encoding="utf-8") as f:
                self.data.update(json.load(f))
        self.products = self.data["products"]

    def save(self):
        with open(self.file + ".new", "w", encoding="utf-8") as f:
            json.dump(self.data, f, ensure_ascii=False, indent=1)
        os.replace(self.file + ".new", self.file)

    def product(self, key, value):
        return next((p for p in self.products if value and str(p.get(key, "")) == str(value)), None)

    def page(self, start):
        products = sorted(self.products, key=lambda p: p["CloudCartID"])[start:start + PAGE]
        goods = [dict({k: p.get(k, "") for k in GOOD_TEXTS}, CloudCartID=p["CloudCartID"], Qtty=p.get("Qtty", "0"),
                      **{k: p[k] for k in GOOD_NUMBERS if k in p}) for p in products]
        root = element("Goods", goods)
        for tag, value in (("CompareBy", self.data["compare_by"]), ("IsFirst", start == 0),
                           ("IsLast", start + PAGE >= len(self.products))):
            root.append(element(tag, value))
        return root

    def orders(self, since):
        operations = []
        for order in self.data["orders"]:
            if float(order.get("Date", 0)) >= since:
                order = dict(order, OperationItems=[self.line(item) for item in order.get("OperationItems", [])])
                operations.append(order)
        return element("Data", {"Operations": operations})

    def line(self, item):
        item = dict(item)
        product = self.product("CloudCartID", item.pop("ProductID", ""))
        if product:
            item["GoodID"] = product.get("ID") or "CCART-%d" % product["CloudCartID"]
        return item

    def upload(self, kind, root):
        """Opens, continues or closes the batched upload of this kind; False for a batch of none started."""
        uploads = self.data.setdefault("uploads", {})
        if root.findtext("IsFirst") == "true":
            uploads[kind] = True
        elif not uploads.get(kind):
            return False
        if root.findtext("IsLast") == "true":
            uploads[kind] = False
        return True

    def receive(self, root):
        if root.tag == "SyncIds":
            for sync in root.iter("SyncId"):
                product = self.product("CloudCartID", sync.findtext("CloudCartId"))
                if product:
                    product["ID"] = sync.findtext("TelbebexId")
            return message("%d IDs synchronized" % len(root.findall("SyncId")))
        if not self.upload(root.tag, root):
            return message("The upload was not started (IsFirst)", False)
        if root.tag == "Goods":
            key = "BarCode2" if self.data["compare_by"] == "SKU" else "BarCode1"
            for good in map(fields, root.iter("Good")):
                good.pop("CloudCartID", None)
                product = self.product("ID", good.get("ID")) or self.product(key, good.get(key))
                if product is None:
                    product = {"CloudCartID": max([p["CloudCartID"] for p in self.products], default=0) + 1}
                    self.products.append(product)
                product.update(good)
            return message("%d products received" % len(root.findall("Good")))
        for item in map(fields, root.iter("Item")):
            product = self.product("ID", item.get("GoodID"))
            if product:
                product.update({k: item[k] for k in ("Qtty", "Price", "DiscountPrice")})
        return message("%d quantities received" % len(root.findall("Item")))


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0) or 0))
        form = {k: v[0] for k, v in parse_qs(body.decode("utf-8"), keep_blank_values=True).items()}
        m = re.fullmatch(r"/(?P<shop>[\w.-]+)/warehousepro/(?P<request>[\w-]+)", self.path.split("?")[0])
        if not m or m.group("request") not in ("products", "orders", "upload-products", "upload-quantities", "sync-ids"):
            return self.answer(404, b"")
        with lock:
            shop = Shop(m.group("shop"))
            request = m.group("request")
            if not form.get("identifier") or not form.get("password"):
                reply = message("Wrong API identifier or key", False)
            elif request == "products":
                reply = shop.page(int(form.get("start_index", 0)))
            elif request == "orders":
                reply = shop.orders(float(form.get("last_sync", 0)))
            else:
                reply = shop.receive(ET.fromstring(re.sub(r"^\s*<\?xml[^>]*\?>", "", form.get("xml", ""))))
                shop.save()
        self.answer(200, ET.tostring(reply, encoding="utf-8"))

    def answer(self, status, body):
        self.send_response(status)
        self.send_header("Content-Type", "application/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
