#!/usr/bin/env python3
"""Stand-in for a PrestaShop shop's web service (/api), which part 014 sends goods to and takes
orders from.

It keeps, in memory, the resources it is sent (products, combinations, stock_availables,
specific_prices, tags, orders, customers, addresses, categories, ...), each entity the XML element
it was given, and answers as the web service does:
  GET    /api/RES                 ids: <prestashop><RES><EL id="1"/>...</RES></prestashop>
  GET    /api/RES?display=full    whole entities; filter[field]=[a|b], sort=[field_ASC|DESC], limit=N
  GET    /api/RES/ID              <prestashop><EL>...</EL></prestashop>, 404 when missing
  POST   /api/RES                 adds each EL of the body (its id when given and free, else the
                                  next one) and answers them; a product gets its stock row
                                  (id_product_attribute 0), a combination its own
  PUT    /api/RES/ID              replaces the entity
  DELETE /api/RES/ID              removes it (a combination with its stock row)
  POST   /api/images/products/ID  keeps the uploaded picture (multipart field "image") in
                                  DATA/images/products/ID/; GET lists the files kept there
The web-service key is the Basic user name (empty password); another key is answered 401. It
starts with languages 1 (en) and 2 (bg) and categories 1 (Root) and 2 (Home).
Usage: prestashop_standin.py PORT KEY DATA_FOLDER   (listens on 127.0.0.1)
"""
import base64, cgi, copy, os, re, sys, threading, xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlparse, parse_qsl

PORT, KEY, DATA = int(sys.argv[1]), sys.argv[2], sys.argv[3]
ELEMENTS = {"addresses": "address", "categories": "category", "taxes": "tax"}
STORE, LOCK = {}, threading.Lock()


def element_of(resource):
    return ELEMENTS.get(resource, resource[:-1])


def entity_id(entity):
    return int(entity.findtext("id") or 0)


def add(resource, entity, wanted=None):
    items = STORE.setdefault(resource, {})
    wanted = wanted if wanted is not None else entity_id(entity)
    new_id = wanted if wanted > 0 and wanted not in items else max(items, default=0) + 1
    for old in entity.findall("id"):
        entity.remove(old)
    ET.SubElement(entity, "id").text = str(new_id)
    items[new_id] = entity
    if resource in ("products", "combinations"):
        stock = ET.Element("stock_available")
        for name, value in (("id_product", entity.findtext("id_product") if resource == "combinations" else str(new_id)),
                            ("id_product_attribute", str(new_id) if resource == "combinations" else "0"), ("id_shop", "1"), ("quantity", "0")):
            ET.SubElement(stock, name).text = value
        add("stock_availables", stock)
    return entity


def text_of(entity, field):
    child = entity.find(field)
    if child is None:
        return ""
    language = child.find("language")
    return (language.text if language is not None else child.text) or ""


def matches(entity, field, condition):
    value = text_of(entity, field)
    if condition.startswith("[") and condition.endswith("]"):
        return value in condition[1:-1].split("|")
    return value == condition


def texts(name):
    return "".join("<%s><language id=\"1\">%s</language></%s>" % (f, v, f) for f, v in (("name", name), ("description", ""), ("meta_description", "")))


def seed():
    for resource, xml in (("languages", "<language><id>1</id><iso_code>en</iso_code></language>"),
                          ("languages", "<language><id>2</id><iso_code>bg</iso_code></language>"),
                          ("categories", "<category><id>1</id><id_parent>0</id_parent>" + texts("Root") + "</category>"),
                          ("categories", "<category><id>2</id><id_parent>1</id_parent>" + texts("Home") + "</category>")):
        add(resource, ET.fromstring(xml))


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, root=None, body=None):
        body = body if body is not None else (ET.tostring(root, encoding="utf-8") if root is not None else b"")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def route(self):
        auth = self.headers.get("Authorization", "")
        user = base64.b64decode(auth[6:]).decode().split(":")[0] if auth.startswith("Basic ") else ""
        if user != KEY:
            self.answer(401)
            return None
        url = urlparse(self.path)
        parts = [p for p in url.path.split("/") if p][1:]
        return parts, dict(parse_qsl(url.query))

    def body(self):
        return self.rfile.read(int(self.headers.get("Content-Length", 0)))

    def do_GET(self):
        route = self.route()
        if route is None:
            return
        parts, query = route
        if parts[:2] == ["images", "products"]:
            folder = os.path.join(DATA, "images", "products", parts[2])
            root = ET.Element("prestashop")
            for name in sorted(os.listdir(folder)) if os.path.isdir(folder) else []:
                ET.SubElement(root, "image", name=name)
            return self.answer(200, root)
        resource = parts[0]
        with LOCK:
            items = STORE.get(resource, {})
            root = ET.Element("prestashop")
            if len(parts) > 1:
                entity = items.get(int(parts[1]))
                if entity is None:
                    return self.answer(404)
                root.append(copy.deepcopy(entity))
                return self.answer(200, root)
            chosen = [e for e in items.values()
                      if all(matches(e, k[7:-1], v) for k, v in query.items() if k.startswith("filter["))]
            sort = re.fullmatch(r"\[?(\w+?)_(ASC|DESC)\]?", query.get("sort", "id_ASC"))
            chosen.sort(key=lambda e: (int(text_of(e, sort.group(1))) if text_of(e, sort.group(1)).isdigit() else text_of(e, sort.group(1))),
                        reverse=sort.group(2) == "DESC")
            if "limit" in query:
                chosen = chosen[:int(query["limit"])]
            listing = ET.SubElement(root, resource)
            for entity in chosen:
                if query.get("display") == "full":
                    listing.append(copy.deepcopy(entity))
                else:
                    ET.SubElement(listing, element_of(resource), id=str(entity_id(entity)))
            return self.answer(200, root)

    def do_POST(self):
        route = self.route()
        if route is None:
            return
        parts, _ = route
        if parts[:2] == ["images", "products"]:
            form = cgi.FieldStorage(fp=self.rfile, headers=self.headers, environ={"REQUEST_METHOD": "POST"})
            folder = os.path.join(DATA, "images", "products", parts[2])
            os.makedirs(folder, exist_ok=True)
            with open(os.path.join(folder, os.path.basename(form["image"].filename)), "wb") as image:
                image.write(form["image"].file.read())
            return self.answer(200, ET.Element("prestashop"))
        resource, sent = parts[0], ET.fromstring(self.body())
        if resource == "tags" and any(not (e.findtext("name") or "").strip() for e in sent):
            return self.answer(400, body=b"<prestashop><errors><error><message>name is required</message></error></errors></prestashop>")
        with LOCK:
            root = ET.Element("prestashop")
            for entity in list(sent):
                root.append(copy.deepcopy(add(resource, entity)))
        return self.answer(201, root)

    def do_PUT(self):
        route = self.route()
        if route is None:
            return
        parts, _ = route
        resource, entity = parts[0], ET.fromstring(self.body())[0]
        with LOCK:
            if int(parts[1]) not in STORE.get(resource, {}):
                return self.answer(404)
            STORE[resource][int(parts[1])] = entity
            root = ET.Element("prestashop")
            root.append(copy.deepcopy(entity))
        return self.answer(200, root)

    def do_DELETE(self):
        route = self.route()
        if route is None:
            return
        parts, _ = route
        resource, number = parts[0], int(parts[1])
        with LOCK:
            if STORE.get(resource, {}).pop(number, None) is None:
                return self.answer(404)
            if resource == "combinations":
                stocks = STORE.get("stock_availables", {})
                for key in [k for k, s in stocks.items() if s.findtext("id_product_attribute") == str(number)]:
                    del stocks[key]
        return self.answer(200)


if __name__ == "__main__":
    seed()
    ThreadingHTTPServer(("127.0.0.1", PORT), Handler).serve_forever()
