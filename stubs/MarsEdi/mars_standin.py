#!/usr/bin/env python3
"""Stand-in for the MARS EDI REST service (supplier invoices in, sales out) that part 009 calls.

It serves what its data folder holds and keeps what it is sent there:
  invoices/<documentId>.xml   supplier invoice messages (<Message><Documents><Invoic>...), listed
                              by the invoice-list route and served by the document route
  catalog.xml                 the product catalogue (<Document-ProductCatalogue>...)
  confirmed/<documentId>      written when an invoice is confirmed; such invoices are left out of
                              the list unless includeDownloaded=true
  received/<kind>.jsonl       each JSON array posted to a sales route, one line per post
                              (kind: payments, categories, sales, aggregated)
Usage: mars_standin.py PORT DATA_FOLDER   (listens on 127.0.0.1)
"""
import json, os, re, sys, xml.etree.ElementTree as ET
from datetime import date, datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlparse, parse_qs

DATA = sys.argv[2]
ACCOUNT = r"/country/(?P<country>\w+)/(?:clientId/[^/]+/apiKey/[^/]+|apiKey/[^/]+/clientId/[^/]+)"
SALES = {"paymentType": "payments", "category": "categories", "aggregated": "aggregated", "": "sales"}


def path(*parts):
    return os.path.join(DATA, *parts)


def invoice_summary(document_id):
    header = ET.parse(path("invoices", document_id + ".xml")).getroot().find("./Documents/Invoic/Header")
    return {"documentId": document_id, "documentNumber": header.findtext("Invoice_number"),
            "documentDate": header.findtext("InvoiceDate"), "relatedDocumentNumber": "",
            "issuer": header.findtext("Seller/Name"), "recipient": header.findtext("Buyer/Name"), "location": ""}


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body=b"", content_type="application/json"):
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        url = urlparse(self.path)
        if not self.headers.get("Authorization", "").startswith("Basic "):
            return self.answer(401)
        m = re.fullmatch(r"/epos-trader-invoice/invoices" + ACCOUNT + r"(?:/documentId/(?P<id>[\w.-]+))?", url.path)
        if m and m.group("id"):
            file = path("invoices", m.group("id") + ".xml")
            if not os.path.exists(file):
                return self.answer(404)
            with open(file, "rb") as f:
                return self.answer(200, f.read(), "application/xml")
        if m:
            query = parse_qs(url.query)
            start, end = (date.fromisoformat(query[k][0]) for k in ("startDate", "endDate"))
            downloaded = query.get("includeDownloaded", ["false"])[0] == "true"
            documents = []
            for name in sorted(os.listdir(path("invoices"))) if os.path.isdir(path("invoices")) else []:
                document_id = name[:-4]
                summary = invoice_summary(document_id)
                if start <= datetime.fromisoformat(summary["documentDate"][:19]).date() <= end and \
                        (downloaded or not os.path.exists(path("confirmed", document_id))):
                    documents.append(summary)
            return self.answer(200, json.dumps({"count": len(documents), "documents": documents}).encode())
        if re.fullmatch(r"/epos-trader-catalog/catalog" + ACCOUNT + r"/catalogVersion/\d+", url.path):
            with open(path("catalog.xml"), "rb") as f:
                return self.answer(200, f.read(), "application/xml")
        self.answer(404)

    def do_POST(self):
        url = urlparse(self.path)
        body = self.rfile.read(int(self.headers.get("Content-Length", 0) or 0))
        if not self.headers.get("Authorization", "").startswith("Basic "):
            return self.answer(401)
        m = re.fullmatch(r"/epos-trader-invoice/invoices" + ACCOUNT + r"/confirm/documentId/(?P<id>[\w.-]+)", url.path)
        if m:
            if not os.path.exists(path("invoices", m.group("id") + ".xml")):
                return self.answer(404)
            os.makedirs(path("confirmed"), exist_ok=True)
            open(path("confirmed", m.group("id")), "w").close()
            return self.answer(201)
        m = re.fullmatch(r"/epos-trader-ingestion/sales/country/\w+(?:/(?P<kind>paymentType|category|aggregated))?/apiKey/[^/]+/clientId/[^/]+", url.path)
        if m:
            rows = json.loads(body or b"[]")
            if not isinstance(rows, list):
                return self.answer(400)
            os.makedirs(path("received"), exist_ok=True)
            with open(path("received", SALES[m.group("kind") or ""] + ".jsonl"), "a") as f:
                f.write(json.dumps(rows, ensure_ascii=False) + "\n")
            return self.answer(201)
        self.answer(404)

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
