#!/usr/bin/python3
"""Stand-in for the Platforma OFD EDI operator's API ("Платформа ЭДО") that 025_WarehouseProEDIConnector calls.

Serves on 127.0.0.1 (port and data folder from the command line: 8140, /tmp/warehouse-platforma)
from what its data folder holds and keeps there what it is sent:
  users.json          the users registered: {id, certificate (base64 DER), user}
  subscribers.json    the companies registered: {id, gid, type, details, members}
  documents/<id>.json a document: {id, type, status, file_id, sender, created, recipient_id, invoice,
                      parent}; documents/<id>.xml its content (windows-1251), <id>.p7s its signature
Routes:
  POST /security/public/api/v3/oauth/token        grant_type=signature, signature = base64 CMS holding
                                                  {nonce, ts}: a token for the signer's certificate (a
                                                  partner's when its subject names Telbebex); a ts more
                                                  than 60 s old or a nonce used before: "nonce expired"
  POST /security/public/api/v3/partner/users      (partner token) a user by its certificate; 409 if held
  GET  /subscriber/public/api/v3/subscribers      the companies by gid, inn, kpp
  GET  /subscriber/public/api/v3/offer            the offer (PDF)
  POST /subscriber/public/api/v3/subscribers      a company, offer_acceptance.signature = detached CMS of
                                                  the offer; 201, or 409 when its INN and KPP are held
  PUT  /subscriber/public/api/v3/subscribers/{gid}/members/{userId|me}   the user joins the company
  GET  /document/public/api/v3/documents          the documents to recipient_id by status, type, dates, pages
  GET  /document/public/api/v3/documents/{id}/content       the document's XML (406 when there is none)
  PUT  /document/public/api/v3/documents/{id}/signature     its detached CMS signature; it becomes SIGNED
  GET  /document/public/api/v3/document-flows?id=           the document with its child documents (slaves)
  PUT  /document/public/api/v3/documents/{id}/acceptance    the buyer's title, a child (409 if there is one)
  PUT  /document/public/api/v3/documents/{id}/notification  a receipt notice, a child (409 if there is one)
  PUT  /document/public/api/v3/documents/{id}/rejection     a clarification notice, a child; REJECTED
Every other route needs a user's token (Authorization: Bearer); signatures are checked by openssl with
any certificate (the operator wants a qualified one). Errors answer {"message": ...}.
"""
import base64, glob, json, os, re, subprocess, sys, tempfile, time, uuid
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse

DATA = sys.argv[2] if len(sys.argv) > 2 else "/tmp/warehouse-platforma"
OFFER = b"%PDF-1.4\n% Offer of the EDI operator (stand-in)\n%%EOF\n"
TYPES = {"acceptance": "ON_NSCHFDOPPOK", "notification": "DP_IZVPOL", "rejection": "DP_UVUTOCH"}
tokens, nonces = {}, set()


def path(*parts):
    return os.path.join(DATA, *parts)


def load(name, default):
    return json.load(open(path(name), encoding="utf-8")) if os.path.exists(path(name)) else default


def save(name, value):
    json.dump(value, open(path(name), "w", encoding="utf-8"), ensure_ascii=False, indent=1)


def cms(signature, content=None):
    """(content, signer certificate as base64 DER) of a valid CMS signature (of content when detached), else None."""
    with tempfile.TemporaryDirectory() as folder:
        sig, data, out, certs = (os.path.join(folder, n) for n in ("sig", "data", "out", "certs"))
        open(sig, "wb").write(signature)
        args = ["openssl", "cms", "-verify", "-binary", "-noverify", "-inform", "DER", "-in", sig, "-out", out, "-certsout", certs]
        if content is not None:
            open(data, "wb").write(content)
            args += ["-content", data]
        if subprocess.run(args, capture_output=True).returncode != 0:
            return None
        pem = open(certs).read().split("-----END CERTIFICATE-----")[0]
        return open(out, "rb").read(), "".join(pem.split("-----BEGIN CERTIFICATE-----")[1].split())


def subject(certificate_b64):
    with tempfile.NamedTemporaryFile() as f:
        f.write(base64.b64decode(certificate_b64))
        f.flush()
        return subprocess.run(["openssl", "x509", "-inform", "DER", "-in", f.name, "-noout", "-subject"], capture_output=True, text=True).stdout


def document(doc_id):
    file = path("documents", "%s.json" % doc_id)
    return json.load(open(file, encoding="utf-8")) if os.path.exists(file) else None


def documents():
    return [json.load(open(f, encoding="utf-8")) for f in glob.glob(path("documents", "*.json"))]


def flow(doc, all_docs):
    return dict(doc, slaves=[flow(d, all_docs) for d in all_docs if str(d.get("parent")) == str(doc["id"])])


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body, content_type="application/json; charset=utf-8"):
        data = body if isinstance(body, bytes) else json.dumps(body, ensure_ascii=False).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def error(self, status, message):
        self.answer(status, {"message": message, "error_description": message})

    def body(self):
        return self.rfile.read(int(self.headers.get("Content-Length", 0)))

    def do_GET(self):
        self.route("GET")

    def do_POST(self):
        self.route("POST")

    def do_PUT(self):
        self.route("PUT")

    def route(self, method):
        url = urlparse(self.path)
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        p = url.path.rstrip("/")
        os.makedirs(path("documents"), exist_ok=True)
        if p == "/security/public/api/v3/oauth/token" and method == "POST":
            form = {k: v[0] for k, v in parse_qs(self.body().decode()).items()}
            signed = cms(base64.b64decode(form.get("signature", ""))) if form.get("grant_type") == "signature" else None
            if signed is None:
                return self.answer(400, {"error": "invalid_grant", "error_description": "Подпись не прошла проверку"})
            auth = json.loads(signed[0])
            if auth["nonce"] in nonces or int(auth["ts"]) < time.time() - 60 or int(auth["ts"]) > time.time() + 60:
                return self.answer(400, {"error": "invalid_grant", "error_description": "nonce or ts expired"})
            nonces.add(auth["nonce"])
            user = next((u for u in load("users.json", []) if u["certificate"] == signed[1]), None)
            if user is None and "Telbebex" not in subject(signed[1]):
                return self.answer(400, {"error": "invalid_grant", "error_description": "Пользователь не найден"})
            token = uuid.uuid4().hex
            tokens[token] = user["id"] if user else "partner"
            return self.answer(200, {"access_token": token, "expires_in": 3600})
        who = tokens.get(self.headers.get("Authorization", "")[7:])
        if who is None:
            return self.error(401, "Требуется авторизация")
        if p == "/security/public/api/v3/partner/users" and method == "POST":
            if who != "partner":
                return self.error(403, "Нужен токен партнёра")
            request, users = json.loads(self.body()), load("users.json", [])
            if any(u["certificate"] == request["certificate"] for u in users):
                return self.error(409, "Пользователь уже существует")
            users.append({"id": len(users) + 1, "certificate": request["certificate"], "user": request["user"]})
            save("users.json", users)
            return self.answer(200, {"id": len(users)})
        if who == "partner":
            return self.error(401, "Нужен токен пользователя")
        subscribers = load("subscribers.json", [])
        if p == "/subscriber/public/api/v3/subscribers" and method == "GET":
            found = [s for s in subscribers if all(query.get(k) in (None, s.get(k) if k == "gid" else s["details"].get(k)) for k in ("gid", "inn", "kpp"))]
            return self.answer(200, [{k: s[k] for k in ("id", "gid", "type", "details")} for s in found])
        if p == "/subscriber/public/api/v3/offer" and method == "GET":
            return self.answer(200, OFFER, "application/pdf")
        if p == "/subscriber/public/api/v3/subscribers" and method == "POST":
            request = json.loads(self.body())
            details = request.get("details", {})
            if any(s["details"].get("inn") == details.get("inn") and s["details"].get("kpp") == details.get("kpp") for s in subscribers):
                return self.error(409, "Организация уже зарегистрирована")
            signature = request.get("offer_acceptance", {}).get("signature", "")
            if not signature or cms(base64.b64decode(signature), OFFER) is None:
                return self.error(400, "Подпись оферты не прошла проверку")
            company = dict(request, id=len(subscribers) + 1, gid=str(uuid.uuid4()), members=[])
            subscribers.append(company)
            save("subscribers.json", subscribers)
            return self.answer(201, {k: company[k] for k in ("id", "gid", "type", "details")})
        m = re.fullmatch(r"/subscriber/public/api/v3/subscribers/([^/]+)/members/([^/]+)", p)
        if m and method == "PUT":
            company = next((s for s in subscribers if s["gid"] == m.group(1)), None)
            if company is None:
                return self.error(404, "Организация не найдена")
            user = who if m.group(2) == "me" else int(m.group(2))
            company["members"] = sorted(set(company["members"]) | {user})
            save("subscribers.json", subscribers)
            return self.answer(200, {"user_id": user})
        if p == "/document/public/api/v3/documents" and method == "GET":
            types = [t.strip() for t in query.get("type", "").split(",") if t.strip()]
            found = sorted((d for d in documents() if d.get("parent") is None and d.get("recipient_id") == query.get("recipient_id")
                            and query.get("status") in (None, d["status"]) and (not types or d.get("title", "SELLER_TITLE") in types)
                            and query.get("created_from", "")[:10] <= d["created"][:10] <= query.get("created_till", "9999")[:10]),
                           key=lambda d: (d["created"], int(d["id"])))
            size, page = int(query.get("page_size", 20)), int(query.get("page", 0))
            return self.answer(200, found[page * size:(page + 1) * size])
        if p == "/document/public/api/v3/document-flows" and method == "GET":
            doc, all_docs = document(query.get("id")), documents()
            return self.answer(200, [flow(doc, all_docs)] if doc else [])
        m = re.fullmatch(r"/document/public/api/v3/documents/(\d+)/(content|signature|acceptance|notification|rejection)", p)
        doc = document(m.group(1)) if m else None
        if m and doc is None:
            return self.error(406, "Документ не найден")
        if m and m.group(2) == "content" and method == "GET":
            if not os.path.exists(path("documents", "%s.xml" % doc["id"])):
                return self.error(406, "Документ не найден")
            return self.answer(200, open(path("documents", "%s.xml" % doc["id"]), "rb").read(), "application/xml; charset=windows-1251")
        if m and m.group(2) == "signature" and method == "PUT":
            signature = self.body()
            if cms(signature, open(path("documents", "%s.xml" % doc["id"]), "rb").read()) is None:
                return self.error(400, "Подпись не прошла проверку")
            open(path("documents", "%s.p7s" % doc["id"]), "wb").write(signature)
            doc["status"] = "SIGNED"
            json.dump(doc, open(path("documents", "%s.json" % doc["id"]), "w", encoding="utf-8"), ensure_ascii=False)
            return self.answer(200, {"id": doc["id"]})
        if m and method == "PUT":
            kind, request = m.group(2), json.loads(self.body() or b"{}")
            if kind != "rejection" and any(str(d.get("parent")) == str(doc["id"]) and d["type"] == TYPES[kind] for d in documents()):
                return self.error(409, "Документ уже создан")
            child = {"id": max([int(d["id"]) for d in documents()] + [0]) + 1, "type": TYPES[kind], "status": "DRAFT",
                     "file_id": str(uuid.uuid4()), "sender": {"id": doc.get("recipient_id")}, "created": datetime.now().isoformat(timespec="seconds"),
                     "parent": doc["id"]}
            xml = '<?xml version="1.0" encoding="windows-1251"?>\n<Файл ИдФайл="%s" Вид="%s">%s</Файл>\n' % (
                child["file_id"], TYPES[kind], json.dumps(request, ensure_ascii=False).replace("&", "&amp;").replace("<", "&lt;"))
            open(path("documents", "%s.xml" % child["id"]), "wb").write(xml.encode("cp1251", "replace"))
            json.dump(child, open(path("documents", "%s.json" % child["id"]), "w", encoding="utf-8"), ensure_ascii=False)
            if kind != "notification":
                doc["status"] = "ACCEPTED" if kind == "acceptance" else "REJECTED"
                json.dump(doc, open(path("documents", "%s.json" % doc["id"]), "w", encoding="utf-8"), ensure_ascii=False)
            return self.answer(200, {"id": child["id"]})
        self.error(404, "Не найдено: " + p)


if __name__ == "__main__":
    os.makedirs(path("documents"), exist_ok=True)
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8140), Handler).serve_forever()
