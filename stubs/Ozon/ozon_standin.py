#!/usr/bin/env python3
"""Stand-in for the Ozon Seller API's FBS postings (list and get) that part 012 calls.

Each seller account (its Client-Id) has a folder of the postings it holds, one JSON file each, as
the marketplace returns them (posting_number, status, in_process_at, customer, products,
financial_data ...):
  <DATA_FOLDER>/<client-id>/<posting_number>.json
Routes (POST, JSON body, headers Client-Id and Api-Key):
  /v3/posting/fbs/list  {dir, filter: {since, to, status}, limit, offset, with}
                        -> {"result": {"postings": [...], "has_next": ...}}: the postings in process
                           between since and to (of the status, when given), by that time, paged
  /v3/posting/fbs/get   {posting_number, with} -> {"result": posting}, 404 when there is none
The blocks analytics_data, barcodes and financial_data come only when "with" asks for them.
Errors answer as Ozon does: {"code", "message", "details"}.
Usage: ozon_standin.py PORT DATA_FOLDER   (listens on 127.0.0.1)
"""
import json, os, sys
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

DATA = sys.argv[2]
BLOCKS = ("analytics_data", "barcodes", "financial_data")


def moment(text):
    return datetime.fromisoformat(text[:19])


def postings(client):
    folder = os.path.join(DATA, os.path.basename(client))
    found = []
    for name in sorted(os.listdir(folder)) if os.path.isdir(folder) else []:
        with open(os.path.join(folder, name), encoding="utf-8") as f:
            found.append(json.load(f))
    return found


def shown(posting, blocks):
    return {key: None if key in BLOCKS and not blocks.get(key) else value for key, value in posting.items()}


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body):
        data = json.dumps(body, ensure_ascii=False).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def error(self, status, code, message):
        self.answer(status, {"code": code, "message": message, "details": []})

    def do_POST(self):
        request = json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0) or 0)) or b"{}")
        client = self.headers.get("Client-Id", "")
        if not client or not self.headers.get("Api-Key"):
            return self.error(401, 16, "Client-Id and Api-Key headers are required")
        blocks = request.get("with") or {}
        if self.path == "/v3/posting/fbs/list":
            where = request.get("filter") or {}
            if not where.get("since") or not where.get("to"):
                return self.error(400, 3, "filter.since and filter.to are required")
            since, to = moment(where["since"]), moment(where["to"])
            found = [p for p in postings(client) if since <= moment(p["in_process_at"]) <= to and where.get("status") in (None, "", p["status"])]
            found.sort(key=lambda p: moment(p["in_process_at"]), reverse=str(request.get("dir", "asc")).lower() == "desc")
            offset, limit = int(request.get("offset", 0)), int(request.get("limit", 1000))
            return self.answer(200, {"result": {"postings": [shown(p, blocks) for p in found[offset:offset + limit]], "has_next": offset + limit < len(found)}})
        if self.path == "/v3/posting/fbs/get":
            found = [p for p in postings(client) if p["posting_number"] == request.get("posting_number")]
            if not found:
                return self.error(404, 5, "Posting not found")
            return self.answer(200, {"result": shown(found[0], blocks)})
        self.error(404, 5, "Not found")

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
