#!/usr/bin/env python3
"""Stand-in for the VSDC, the tax authority's sales data controller (Rwanda, Kenya, Zambia) that
part 016 calls: JSON posted to <base URL><area>/<verb>, answered as {resultCd, resultMsg, resultDt,
data}.

It keeps one file per taxpayer in its data folder, <tin>.json, and answers from what it holds:
  branches      a branch's device, registered by its first initialisation (000); the same device
                again gets 902, another device 901; every other route needs an initialised branch
  items, users, insurances, customers, purchases, stockMovements, stockMaster, sales
                what the save routes are sent, kept by their keys (a resend replaces)
  imports       the items customs declared for the taxpayer (put in the file by whoever stands for
                customs); an update sets an item's status and the item it is taken in as
  itemClasses, codes, notices
                lists put in the file, served as they are
The incoming purchases of a taxpayer are the sales of the other taxpayers whose custTin is it.
A list with nothing in it is answered with 001, a request without tin or bhfId with 910.
Usage: vsdc_standin.py PORT DATA_FOLDER   (listens on 127.0.0.1)
"""
import json, os, sys, threading
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

DATA = sys.argv[2]
LOCK = threading.Lock()
MESSAGES = {"000": "It is succeeded", "001": "There is no search result", "901": "It is not valid device",
            "902": "This device is installed", "910": "Request parameter error"}
# save routes: list kept and the fields that name a record
SAVES = {"items/saveItems": ("items", ["itemCd"]), "branches/saveBrancheUsers": ("users", ["bhfId", "userId"]),
         "branches/saveBrancheInsurances": ("insurances", ["bhfId", "isrccCd"]),
         "branches/saveBrancheCustomers": ("customers", ["bhfId", "custNo"]),
         "trnsPurchase/savePurchases": ("purchases", ["bhfId", "invcNo"]),
         "stock/saveStockItems": ("stockMovements", ["bhfId", "sarNo"]),
         "stockMaster/saveStockMaster": ("stockMaster", ["bhfId", "itemCd"]), "trnsSales/saveSales": ("sales", ["bhfId", "invcNo"])}
# select routes: list served and the name of the list in the answer
SELECTS = {"code/selectCodes": ("codes", "clsList"), "itemClass/selectItemsClass": ("itemClasses", "itemClsList"),
           "items/selectItems": ("items", "itemList"), "notices/selectNotices": ("notices", "noticeList"),
           "imports/selectImportItems": ("imports", "itemList"), "stock/selectStockItems": ("stockMovements", "stockList")}


def load(tin):
    file = os.path.join(DATA, tin + ".json")
    if not os.path.exists(file):
        return {"tin": tin, "branches": {}}
    with open(file, encoding="utf-8") as f:
        return json.load(f)


def store(taxpayer):
    with open(os.path.join(DATA, taxpayer["tin"] + ".json"), "w", encoding="utf-8") as f:
        json.dump(taxpayer, f, ensure_ascii=False, indent=1)


def incoming_purchases(tin):
    purchases = []
    for name in sorted(os.listdir(DATA)):
        if name.endswith(".json") and name != tin + ".json":
            seller = load(name[:-5])
            for sale in seller.get("sales", []):
                if sale.get("custTin") == tin:
                    purchase = {k: v for k, v in sale.items() if k not in ("tin", "bhfId", "invcNo", "custTin", "custNm", "receipt")}
                    purchase.update(spplrTin=sale.get("tin"), spplrBhfId=sale.get("bhfId"), spplrInvcNo=sale.get("invcNo"),
                                    spplrNm=(sale.get("receipt") or {}).get("trdeNm") or seller.get("taxprNm", ""))
                    purchases.append(purchase)
    return purchases


def answer(request, route):
    tin, branch = request.get("tin"), request.get("bhfId")
    if not tin or not branch:
        return "910", None
    taxpayer = load(tin)
    device = taxpayer["branches"].get(branch)
    if route == "initializer/selectInitInfo":
        if device is None:
            device = {"tin": tin, "bhfId": branch, "dvcSrlNo": request.get("dvcSrlNo"),
                      "dvcId": tin + branch + "%04d" % (len(taxpayer["branches"]) + 1), "sdcId": "SDC" + tin, "mrcNo": "MRC" + tin + branch}
            taxpayer["branches"][branch] = device
            store(taxpayer)
            return "000", {"info": device}
        return ("902", {"info": device}) if device["dvcSrlNo"] == request.get("dvcSrlNo") else ("901", None)
    if device is None:
        return "901", None
    if route in SAVES:
        kept, keys = SAVES[route]
        records = [r for r in taxpayer.get(kept, []) if any(r.get(k) != request.get(k) for k in keys)]
        taxpayer[kept] = records + [request]
        store(taxpayer)
        return "000", None
    if route == "imports/updateImportItems":
        for item in taxpayer.get("imports", []):
            if item.get("taskCd") == request.get("taskCd") and item.get("itemSeq") == request.get("itemSeq"):
                item.update({k: request.get(k) for k in ("imptItemSttsCd", "itemClsCd", "itemCd", "remark", "modrId", "modrNm")})
                store(taxpayer)
                return "000", None
        return "001", None
    if route == "branches/selectBranches":
        listed, name = list(taxpayer["branches"].values()), "bhfList"
    elif route == "customers/selectCustomer":
        listed = [c for n in os.listdir(DATA) if n.endswith(".json") for c in load(n[:-5]).get("customers", [])
                  if c.get("custTin") == request.get("custmTin")]
        name = "custList"
    elif route == "trnsPurchase/selectTrnsPurchaseSales":
        listed, name = incoming_purchases(tin), "saleList"
    elif route in SELECTS:
        listed, name = taxpayer.get(SELECTS[route][0], []), SELECTS[route][1]
    else:
        return None, None
    return ("000", {name: listed}) if listed else ("001", None)


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        route = "/".join(self.path.strip("/").split("/")[-2:])
        try:
            request = json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0) or 0)) or b"{}")
        except ValueError:
            request = {}
        with LOCK:
            code, data = answer(request if isinstance(request, dict) else {}, route)
        if code is None:
            return self.send_error(404)
        body = json.dumps({"resultCd": code, "resultMsg": MESSAGES[code], "resultDt": datetime.now().strftime("%Y%m%d%H%M%S"),
                           "data": data}, ensure_ascii=False).encode()
        self.send_response(200)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


os.makedirs(DATA, exist_ok=True)
ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
