#!/usr/bin/env python3
"""Stand-in for the SOAP web services of Kazakhstan's e-invoice system (IS ESF) that part 011 calls.

It speaks SOAP 1.1 over HTTPS on 127.0.0.1, at the paths the part's ConfigManagerFacade names under
its HTTPAddress setting (https://127.0.0.1:PORT):
  /esf-web/ws/api1/SessionService              createSession, currentSessionStatus, closeSession
  /esf-web/ws/api1/InvoiceService              queryInvoice, queryInvoiceById, queryUpdates,
                                               confirmInvoiceById, declineInvoiceById, revokeInvoiceById
  /esf-web/ws/api1/UploadInvoiceService        syncInvoice
  /esf-web/ws/api1/SntService                  uploadSnt, querySntById, queryUpdate
  /esf-web/vstore-ws/api1/UFormService         uploadUForm, queryUpdates
  /esf-web/vstore-ws/api1/TaxpayerStoreService list (each taxpayer has one store, made on first use)
  /esf-web/vstore-ws/api1/VstoreBalanceService queryCurrentStatus, queryUpdates
A session belongs to the TIN it was created for. The documents it is sent are kept, with their
status, in DATA_FOLDER/esf.json, and the queries are answered from them: a document is OUTBOUND for
the TIN of its seller and INBOUND for the TIN of its customer; a query answers its list element of
them, empty when none matches. An uploaded SNT moves its goods in
the virtual warehouse: out of the seller's store (OUTCOME, where it holds them) and into the
customer's (INCOME).
The certificate of the HTTPS server is DATA_FOLDER/cert.pem (made with openssl when missing).
Usage: esf_standin.py PORT DATA_FOLDER
"""
import json, os, re, ssl, subprocess, sys, threading, xml.etree.ElementTree as ET
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

PORT, DATA = int(sys.argv[1]), sys.argv[2]
STATE = os.path.join(DATA, "esf.json")
SERVICES = ("SessionService", "InvoiceService", "UploadInvoiceService", "SntService", "UFormService", "TaxpayerStoreService", "VstoreBalanceService")
lock = threading.Lock()
state = {"next": 1, "sessions": {}, "invoices": [], "snts": [], "uforms": [], "stores": [], "balances": [], "updates": []}
if os.path.exists(STATE):
    with open(STATE) as f:
        state = json.load(f)


class Fault(Exception):
    pass


def save():
    with open(STATE, "w") as f:
        json.dump(state, f)


def new_id():
    state["next"] += 1
    return state["next"] - 1


def now():
    return datetime.now().replace(microsecond=0).isoformat()


def local(tag):
    return tag.rsplit("}", 1)[-1]


def child(element, name):
    for c in element:
        if local(c.tag) == name:
            return c
    return None


def text(element, name, default=""):
    c = child(element, name)
    return c.text or default if c is not None else default


def children(element, name):
    return [c for c in element if local(c.tag) == name]


def event_date(value):
    """The client's xs:dateTime (with or without fraction and zone) as the stand-in keeps it."""
    return value[:19] if value else "0001-01-01T00:00:00"


def body(xml):
    """A document body (ESF, SNT, UForm) as a tree; its XML declaration is dropped."""
    return ET.fromstring(re.sub(r"^\s*<\?xml[^>]*\?>", "", xml or ""))


def party_tin(document, *path):
    element = document
    for name in path:
        element = child(element, name) if element is not None else None
    return text(element, "tin") if element is not None else ""


def element(name, value, namespace=None):
    tag = '%s xmlns="%s"' % (name, namespace) if namespace is not None else name
    if isinstance(value, list):
        return "".join(element(name, v, namespace) for v in value)
    if isinstance(value, dict):
        return "<%s>%s</%s>" % (tag, "".join(element(k, v, value.get("xmlns")) for k, v in value.items() if k != "xmlns"), name)
    if isinstance(value, bool):
        value = "true" if value else "false"
    return "<%s>%s</%s>" % (tag, escape(str(value)), name)


def session_tin(request):
    tin = state["sessions"].get(text(request, "sessionId"))
    if tin is None:
        raise Fault("Session is closed or does not exist")
    return tin


def direction_of(document, tin, direction):
    return tin == (document["seller"] if direction == "OUTBOUND" else document["customer"])


def updates_after(items, request, id_key, date_key="lastUpdateDate"):
    """The items after (lastEventDate, last id), oldest first, a block of limit at a time."""
    last_date = event_date(text(request, "lastEventDate"))
    last_id = int(text(request, id_key) or 0)
    limit = int(text(request, "limit") or 0) or 1000
    items = sorted((i for i in items if (i[date_key], i["id"]) > (last_date, last_id)), key=lambda i: (i[date_key], i["id"]))
    return items[:limit], len(items) <= limit


def invoice_info(i):
    return {"invoiceId": i["id"], "registrationNumber": i["registrationNumber"], "invoiceStatus": i["status"],
            "cancelReason": i["cancelReason"], "inputDate": i["inputDate"], "lastUpdateDate": i["lastUpdateDate"], "invoiceBody": i["body"]}


def snt_info(s):
    return {"sntId": s["id"], "registrationNumber": s["registrationNumber"], "status": s["status"], "cancelReason": s["cancelReason"],
            "inputDate": s["inputDate"], "lastUpdateDate": s["lastUpdateDate"], "documentInfo": {"sntBody": s["body"], "signature": s["signature"]}}


def store_of(tin):
    for s in state["stores"]:
        if s["tin"] == tin:
            return s
    store = {"id": new_id(), "externalId": "", "name": "Склад " + tin, "address": "", "storeType": "STORE_HOUSE", "status": "VALID", "tin": tin}
    state["stores"].append(store)
    return store


def move_goods(snt, document):
    """The SNT's goods leave the seller's store and come into the customer's."""
    for product in document.iter():
        if child(product, "productName") is None or child(product, "quantity") is None:
            continue
        name, quantity = text(product, "productName"), float(text(product, "quantity") or 0)
        for tin, sign, direction in ((snt["seller"], -1, "OUTCOME"), (snt["customer"], 1, "INCOME")):
            if not tin:
                continue
            store = store_of(tin)
            balance = next((b for b in state["balances"] if b["taxpayerStoreId"] == store["id"] and b["name"] == name), None)
            if balance is None and sign < 0:
                continue
            if balance is None:
                balance = {"balanceId": new_id(), "tin": tin, "taxpayerStoreId": store["id"], "name": name,
                           "tnvedCode": text(product, "tnvedCode"), "gtinCode": text(product, "gtinCode"), "productId": new_id(),
                           "measureUnitCode": text(product, "measureUnitCode"), "unitPrice": float(text(product, "price") or 0),
                           "manufactureOrImportDocNumber": snt["registrationNumber"], "productNameInImportDoc": name, "quantity": 0.0}
                state["balances"].append(balance)
            balance["quantity"] += sign * quantity
            state["updates"].append({"id": balance["balanceId"], "direction": direction, "balanceId": balance["balanceId"], "productId": balance["productId"],
                                     "taxpayerStoreId": store["id"], "tin": tin, "name": name, "productNameInImportDoc": name,
                                     "updateDate": snt["inputDate"], "unitPrice": balance["unitPrice"], "movementDoc": snt["registrationNumber"]})


def change_invoices(request, ids, status, tin, side):
    errors = []
    for id in ids:
        invoice = next((i for i in state["invoices"] if i["id"] == id), None)
        if invoice is None or invoice[side] != tin:
            errors.append({"invoiceId": id, "text": "Invoice %d not found" % id})
            continue
        invoice["status"], invoice["lastUpdateDate"] = status, now()
        invoice["cancelReason"] = text(request, "reason") if status in ("REVOKED", "DECLINED") else ""
    return ("invoiceChangeStatusResponse", {"errorList": errors})


def handle(service, operation, request):
    """The answer (element name, content) of the request element of a service."""
    if operation == "createSessionRequest":
        tin = text(request, "tin")
        if not tin or not text(request, "x509Certificate"):
            raise Fault("The TIN and the authentication certificate are required")
        session = "%032x" % new_id()
        state["sessions"][session] = tin
        return "createSessionResponse", {"sessionId": session}
    if operation == "currentSessionStatusRequest":
        return "currentSessionStatusResponse", {"status": "OPEN" if text(request, "sessionId") in state["sessions"] else "CLOSED"}
    if operation == "closeSessionRequest":
        state["sessions"].pop(text(request, "sessionId"), None)
        return "closeSessionResponse", {"status": "CLOSED"}
    tin = session_tin(request)
    if operation == "syncInvoiceRequest":
        accepted, declined = [], []
        for index, info in enumerate(children(request, "invoiceUploadInfoList")):
            if not text(info, "signature") or not text(request, "x509Certificate"):
                declined.append({"index": index, "errors": {"errorCode": "SIGNATURE_NOT_VALID", "property": "signature", "text": "The invoice is not signed"}})
                continue
            document = body(text(info, "invoiceBody"))
            invoice = {"id": new_id(), "seller": party_tin(document, "sellers", "SellerV2"), "customer": party_tin(document, "customers", "CustomerV2"),
                       "date": text(document, "date"), "status": "CREATED", "cancelReason": "", "inputDate": now(),
                       "body": text(info, "invoiceBody"), "signature": text(info, "signature")}
            invoice["lastUpdateDate"] = invoice["inputDate"]
            invoice["registrationNumber"] = "ESF-%s-%s-%d" % (tin, invoice["inputDate"][:4], invoice["id"])
            state["invoices"].append(invoice)
            accepted.append({"id": invoice["id"], "index": index})
        return "syncInvoiceResponse1", {"acceptedSet": accepted, "declinedSet": declined}
    if operation == "queryInvoiceRequest":
        criteria = child(request, "criteria")
        first, last = event_date(text(criteria, "dateFrom"))[:10], event_date(text(criteria, "dateTo"))[:10]
        found = [i for i in state["invoices"] if direction_of(i, tin, text(criteria, "direction"))
                 and re.fullmatch(r"\d\d\.\d\d\.\d{4}", i["date"]) and first <= "-".join(reversed(i["date"].split("."))) <= last]
        return "queryInvoiceResponse1", {"invoiceInfoList": {"invoiceInfo": [invoice_info(i) for i in found]}}
    if operation == "invoiceIdRequest":
        ids = [int(c.text) for c in children(request, "idList")]
        found = [i for i in state["invoices"] if i["id"] in ids and tin in (i["seller"], i["customer"])]
        return "queryInvoiceResponse", {"invoiceInfoList": {"invoiceInfo": [invoice_info(i) for i in found]}}
    if operation == "queryUpdatesRequest" and service == "InvoiceService":
        found, last = updates_after([i for i in state["invoices"] if direction_of(i, tin, text(request, "direction"))], request, "lastInvoiceId")
        end = found[-1] if found else {"lastUpdateDate": event_date(text(request, "lastEventDate")), "id": int(text(request, "lastInvoiceId") or 0)}
        return "invoiceUpdateResponse", {"invoiceInfoList": {"invoiceInfo": [invoice_info(i) for i in found]}, "lastBlock": last,
                                         "lastEventDate": end["lastUpdateDate"], "lastInvoiceId": end["id"]}
    if operation == "confirmInvoiceByIdRequest":
        return change_invoices(request, [int(c.text) for c in children(request, "idList")], "DELIVERED", tin, "customer")
    if operation in ("declineInvoiceByIdRequest", "revokeInvoiceByIdRequest"):
        reasons = children(request, "idWithReasonList")
        if not text(request, "x509Certificate") or any(not text(r, "signature") for r in reasons):
            raise Fault("The signature and the signing certificate are required")
        status, side = ("DECLINED", "customer") if operation.startswith("decline") else ("REVOKED", "seller")
        return change_invoices(reasons[0] if reasons else request, [int(text(r, "id")) for r in reasons], status, tin, side)
    if operation == "sntUploadRequest":
        accepted, declined = [], []
        for index, info in enumerate(children(request, "sntInfoList")):
            if not text(info, "signature") or not text(request, "x509Certificate"):
                declined.append({"index": index, "errorList": {"errorCode": "SIGNATURE_NOT_VALID", "property": "signature", "text": "The SNT is not signed"}})
                continue
            document = body(text(info, "sntBody"))
            snt = {"id": new_id(), "seller": party_tin(document, "seller"), "customer": party_tin(document, "customer"), "status": "DELIVERED",
                   "cancelReason": "", "inputDate": now(), "body": text(info, "sntBody"), "signature": text(info, "signature")}
            snt["lastUpdateDate"] = snt["inputDate"]
            snt["registrationNumber"] = "KZ-SNT-%010d" % snt["id"]
            state["snts"].append(snt)
            move_goods(snt, document)
            accepted.append({"id": snt["id"], "registrationNumber": snt["registrationNumber"], "index": index})
        return "sntUploadResponse", {"acceptedList": accepted, "declinedList": declined}
    if operation == "sntQueryByIdRequest":
        ids = [int(c.text) for c in children(request, "idList")]
        return "sntQueryByIdResponse", {"sntInfoList": {"sntInfo": [snt_info(s) for s in state["snts"] if s["id"] in ids and tin in (s["seller"], s["customer"])]}}
    if operation == "sntQueryUpdatesRequest":
        found, last = updates_after([s for s in state["snts"] if direction_of(s, tin, text(request, "direction"))], request, "lastSntId")
        end = found[-1] if found else {"lastUpdateDate": event_date(text(request, "lastEventDate")), "id": int(text(request, "lastSntId") or 0)}
        return "sntQueryUpdatesResponse", {"sntInfoList": {"sntInfo": [snt_info(s) for s in found]}, "lastBlock": last,
                                           "lastEventDate": end["lastUpdateDate"], "lastSntId": end["id"]}
    if operation == "uploadUFormRequest":
        accepted = []
        for index, info in enumerate(children(request, "uFormInfoList")):
            uform = {"id": new_id(), "tin": tin, "status": "PROCESSED", "inputDate": now(), "body": text(info, "uFormBody")}
            uform["lastUpdateDate"], uform["registrationNumber"] = uform["inputDate"], "KZ-UFORM-%010d" % uform["id"]
            state["uforms"].append(uform)
            accepted.append({"id": uform["id"], "registrationNumber": uform["registrationNumber"], "index": index})
        return "uploadUFormResponse", {"acceptedList": accepted, "declinedList": []}
    if operation == "queryUpdatesRequest" and service == "UFormService":
        found, last = updates_after([u for u in state["uforms"] if u["tin"] == tin], request, "lastUFormId")
        end = found[-1] if found else {"lastUpdateDate": event_date(text(request, "lastEventDate")), "id": int(text(request, "lastUFormId") or 0)}
        return "uFormQueryUpdatesResponse", {"uFormInfoList": {"uFormInfo": [{"uFormId": u["id"], "registrationNumber": u["registrationNumber"], "status": u["status"],
                                                                "creatorLogin": tin, "inputDate": u["inputDate"], "lastUpdateDate": u["lastUpdateDate"],
                                                                "uFormBody": u["body"]} for u in found]},
                                             "lastBlock": last, "lastEventDate": end["lastUpdateDate"], "lastUFormId": end["id"]}
    if operation == "taxpayerStoreListRequest":
        store_of(tin)
        return "listTaxpayerStoreResponse", {"taxpayerStoreList": [s for s in state["stores"] if s["tin"] == tin]}
    if operation == "balanceQueryCurrentStatusRequest":
        limit = int(text(request, "limit") or 0) or 1000
        found = [b for b in state["balances"] if b["tin"] == tin and b["balanceId"] > int(text(request, "lastBalanceId") or 0)]
        # The proxy reads a balance's fields in the service's namespace (its type names none of its own).
        return "balanceQueryCurrentStatusResponse", {"balances": [dict(b, xmlns="namespace.vstore") for b in found[:limit]], "lastBlock": len(found) <= limit}
    if operation == "balanceQueryUpdatesRequest":
        found, last = updates_after([u for u in state["updates"] if u["tin"] == tin and u["direction"] == text(request, "direction")],
                                    request, "lastBalanceId", "updateDate")
        return "balanceQueryUpdatesResponse", {"updates": [{k: v for k, v in u.items() if k not in ("id", "direction")} for u in found], "lastBlock": last}
    raise Fault("Unknown operation " + operation)


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, xml):
        data = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                "<soap:Body>%s</soap:Body></soap:Envelope>" % xml).encode()
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_POST(self):
        service = self.path.split("?")[0].rstrip("/").rsplit("/", 1)[-1]
        if service not in SERVICES:
            return self.answer(404, "")
        envelope = ET.fromstring(self.rfile.read(int(self.headers.get("Content-Length", 0) or 0)))
        request = next(iter(child(envelope, "Body")))
        try:
            with lock:
                name, content = handle(service, local(request.tag), request)
                save()
            inner = "".join(element(k, v) for k, v in content.items())
            # The answer's element is in the namespace the client put its request in (the
            # service's own, or none, as Mono's WCF sends them).
            namespace = request.tag[1:].split("}")[0] if request.tag.startswith("{") else ""
            self.answer(200, '<ns:%s xmlns:ns="%s">%s</ns:%s>' % (name, namespace, inner, name) if namespace else
                        '<%s xmlns="">%s</%s>' % (name, inner, name))
        except Fault as e:
            self.answer(500, "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>%s</faultstring></soap:Fault>" % escape(str(e)))


if __name__ == "__main__":
    os.makedirs(DATA, exist_ok=True)
    cert, key = os.path.join(DATA, "cert.pem"), os.path.join(DATA, "key.pem")
    if not os.path.exists(cert):
        subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-keyout", key, "-out", cert, "-days", "3650",
                        "-subj", "/CN=127.0.0.1", "-addext", "subjectAltName=IP:127.0.0.1"], check=True, capture_output=True)
    server = ThreadingHTTPServer(("127.0.0.1", PORT), Handler)
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain(cert, key)
    server.socket = context.wrap_socket(server.socket, server_side=True)
    server.serve_forever()
