#!/usr/bin/env python3
"""Stand-in for a SummerCart shop's vendors API (modules/extra/vendors/api.php) that part 018 calls.

Each shop is a folder of the data folder, named by the first part of the address's path
(http://127.0.0.1:PORT/<shop>/modules/extra/vendors/api.php). It holds:
  account           "username:secret", the vendor account the API accepts
  feed.xml          the catalogue: the last XML feed posted, kept when it is well-formed
  orders/<id>.xml   the shop's orders, each an <Order> element with the API's order fields
  status/<id>       the status that updateorder last set for an order
Actions, posted as a form with username, secret and version: postxmlfeed (xml) answers
"ok: N products" or "fail: ..."; getorders (afterOrderId) answers <Orders> with the orders of a
larger ID in ID order; updateorder (orderId, orderStatus) answers "ok".
Usage: summercart_standin.py PORT DATA_FOLDER   (listens on 127.0.0.1)
"""
import os, re, sys, xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs

DATA = sys.argv[2]


class Handler(BaseHTTPRequestHandler):
    def answer(self, text, status=200, content_type="text/plain"):
        body = text.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", content_type + "; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_POST(self):
        m = re.fullmatch(r"/([\w.-]+)/modules/extra/vendors/api\.php", self.path)
        form = parse_qs(self.rfile.read(int(self.headers.get("Content-Length", 0) or 0)).decode("utf-8"))
        value = lambda name: form.get(name, [""])[0]
        if not m or not os.path.isdir(os.path.join(DATA, m.group(1))):
            return self.answer("not found", 404)
        shop = os.path.join(DATA, m.group(1))
        with open(os.path.join(shop, "account"), encoding="utf-8") as f:
            if f.read().strip() != value("username") + ":" + value("secret"):
                return self.answer("fail: wrong username or secret")
        action = value("action")
        if action == "postxmlfeed":
            try:
                feed = ET.fromstring(value("xml").encode("utf-8"))
            except ET.ParseError as e:
                return self.answer("fail: the feed is not well-formed XML (%s)" % e)
            with open(os.path.join(shop, "feed.xml"), "w", encoding="utf-8") as f:
                f.write(value("xml"))
            return self.answer("ok: %d products" % len(feed.findall("{*}Products/{*}Product")))
        if action == "getorders":
            after = int(value("afterOrderId") or 0)
            folder = os.path.join(shop, "orders")
            ids = sorted(int(n[:-4]) for n in os.listdir(folder) if n.endswith(".xml")) if os.path.isdir(folder) else []
            orders = []
            for order_id in (i for i in ids if i > after):
                with open(os.path.join(folder, "%d.xml" % order_id), encoding="utf-8") as f:
                    orders.append(f.read().strip())
            return self.answer('<?xml version="1.0" encoding="UTF-8"?><Orders>' + "".join(orders) + "</Orders>", content_type="text/xml")
        if action == "updateorder":
            if not os.path.exists(os.path.join(shop, "orders", value("orderId") + ".xml")):
                return self.answer("fail: no order " + value("orderId"))
            os.makedirs(os.path.join(shop, "status"), exist_ok=True)
            with open(os.path.join(shop, "status", value("orderId")), "w") as f:
                f.write(value("orderStatus"))
            return self.answer("ok")
        self.answer("fail: unknown action " + action)

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
