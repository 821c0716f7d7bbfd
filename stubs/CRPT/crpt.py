#!/usr/bin/python3
"""Stand-in for the CRPT marking API ("Честный знак") that 021_WarehouseProCRPTConnector and
025_WarehouseProEDIConnector call.

Serves on 127.0.0.1 (port from the command line, 8096 by default) from the participants, CDN hosts
and codes of codes.json:
  GET  /api/v4/true-api/cdn/info                 the CDN hosts (http://<this server>/<name>); X-API-KEY
  GET  /<host>/api/v4/true-api/cdn/health/check  the host's avgTimeMs, 503 for a host that is "down"
  POST /<host>/api/v4/true-api/codes/check       {codes: [...]}: each code's check from the codes held
  GET  /api/v3/true-api/auth/key                 {uuid, data} to sign
  POST /api/v3/true-api/auth/simpleSignIn        {uuid, data: CMS signature of data, detached or holding it}
                                                 -> {token}
  POST /api/v3/true-api/cises/info               ["<cis>"] (Bearer token): [{cisInfo}] of the code held
                                                 (packageType, child codes of a pack), 404 when not held
  POST /api/v3/true-api/lk/documents/create      CONNECT_TAP (Bearer token): the signed document's codes
                                                 get their connectDate and expirationDate
The X-API-KEY must be an ECR token of codes.json (its participant is the codes' owner or not). CRPT's
sign-in wants a qualified signature; here any certificate's CMS signature of the flow's own data
(checked by openssl) is taken. Errors answer {"error_message": ...}.
"""
import base64, json, os, re, subprocess, sys, tempfile, time, uuid
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

DATA = json.load(open(os.path.join(os.path.dirname(os.path.abspath(__file__)), "codes.json"), encoding="utf-8"))
CODES = {c["cis"]: c for c in DATA["codes"]}
FORMAT = re.compile(r"^01\d{14}21[\x21-\x7e]{1,20}$")
keys, tokens = {}, set()


def signed(signature_b64, content):
    """True when the base64 CMS signature, detached or holding its content, is a valid signature of content."""
    with tempfile.TemporaryDirectory() as folder:
        sig, data, out = os.path.join(folder, "sig"), os.path.join(folder, "data"), os.path.join(folder, "out")
        try:
            open(sig, "wb").write(base64.b64decode(signature_b64, validate=True))
        except ValueError:
            return False
        open(data, "wb").write(content)
        if subprocess.run(["openssl", "cms", "-verify", "-binary", "-noverify", "-inform", "DER", "-in", sig,
                           "-content", data, "-out", os.devnull], capture_output=True).returncode == 0:
            return True
        return subprocess.run(["openssl", "cms", "-verify", "-binary", "-noverify", "-inform", "DER", "-in", sig,
                               "-out", out], capture_output=True).returncode == 0 and open(out, "rb").read() == content


def check(code, inn):
    cis = code.split("\x1d")[0]
    if not FORMAT.match(cis):
        return {"cis": cis, "valid": False, "found": False, "errorCode": 1, "message": "Код не соответствует формату"}
    held = CODES.get(cis)
    if held is None:
        return {"cis": cis, "valid": False, "found": False, "errorCode": 0, "message": "Код не найден"}
    answer = {"cis": cis, "printView": code, "valid": True, "verified": True, "found": True, "errorCode": 0,
            "message": held["status"], "gtin": cis[2:16], "groupIds": held["groupIds"], "ogvs": [],
            "realizable": held["status"] == "INTRODUCED", "utilised": False, "sold": held["status"] == "RETIRED",
            "isBlocked": held.get("blocked", False), "isOwner": held["ownerInn"] == inn,
            "isTracking": "expireDate" in held, "packageType": held["packageType"], "producerInn": held["producerInn"],
            "grayZone": False, "innerUnitCount": held.get("innerUnitCount", 0), "mrp": held.get("mrp"),
            "productionDate": held["productionDate"]}
    if "expireDate" in held:
        answer["expireDate"] = held["expireDate"]
    return answer


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body):
        data = (body if isinstance(body, str) else json.dumps(body, ensure_ascii=False)).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def error(self, status, message):
        self.answer(status, {"error_message": message, "description": message})

    def body(self):
        return json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0))) or b"null")

    def do_GET(self):
        self.route("GET")

    def do_POST(self):
        self.route("POST")

    def route(self, method):
        path = self.path.split("?")[0]
        match = re.match(r"^/([^/]+)(/api/v4/true-api/(cdn/health/check|codes/check))$", path)
        host = next((h for h in DATA["cdn"] if match and h["name"] == match.group(1)), None)
        if path.startswith("/api/v4/") or host:
            inn = DATA["ecrTokens"].get(self.headers.get("X-API-KEY", ""))
            if inn is None:
                return self.error(401, "Неверный токен ККТ (X-API-KEY)")
            if path == "/api/v4/true-api/cdn/info" and method == "GET":
                return self.answer(200, {"code": 0, "description": "ok", "hosts": [
                    {"host": "http://%s/%s" % (self.headers["Host"], h["name"])} for h in DATA["cdn"]]})
            if host and host.get("down"):
                return self.answer(503, {"code": 503, "description": "Сервер недоступен"})
            if host and match.group(3) == "cdn/health/check" and method == "GET":
                return self.answer(200, {"code": 0, "description": "ok", "avgTimeMs": host["avgTimeMs"]})
            if host and method == "POST":
                codes = (self.body() or {}).get("codes") or []
                if not 0 < len(codes) <= 100:
                    return self.error(400, "Ожидается от 1 до 100 кодов")
                return self.answer(200, {"code": 0, "description": "ok", "codes": [check(c, inn) for c in codes],
                                         "reqId": str(uuid.uuid4()), "reqTimestamp": int(time.time() * 1000)})
        elif path == "/api/v3/true-api/auth/key" and method == "GET":
            key = {"uuid": str(uuid.uuid4()), "data": uuid.uuid4().hex}
            keys[key["uuid"]] = key["data"]
            return self.answer(200, key)
        elif path == "/api/v3/true-api/auth/simpleSignIn" and method == "POST":
            request = self.body() or {}
            data = keys.pop(request.get("uuid"), None)
            if data is None or not signed(request.get("data", ""), data.encode("utf-8")):
                return self.error(401, "Подпись не прошла проверку")
            token = uuid.uuid4().hex
            tokens.add(token)
            return self.answer(200, {"token": token})
        elif path == "/api/v3/true-api/cises/info" and method == "POST":
            if self.headers.get("Authorization", "")[7:] not in tokens:
                return self.error(401, "Требуется авторизация")
            cises = self.body() or []
            held = [CODES.get(cis) for cis in cises]
            if None in held:
                return self.answer(404, [{"cisInfo": {"requestedCis": cis, "cis": cis}, "errorMessage": "Код не найден",
                                          "errorCode": "404"} for cis, code in zip(cises, held) if code is None])
            return self.answer(200, [{"cisInfo": {"requestedCis": cis, "cis": cis, "gtin": cis[2:16], "packageType": code["packageType"],
                                                  "status": code["status"], "ownerInn": code["ownerInn"], "producerInn": code["producerInn"],
                                                  "child": code.get("child", [])}} for cis, code in zip(cises, held)])
        elif path == "/api/v3/true-api/lk/documents/create" and method == "POST":
            if self.headers.get("Authorization", "")[7:] not in tokens:
                return self.error(401, "Требуется авторизация")
            request = self.body() or {}
            if request.get("document_format") != "MANUAL" or request.get("type") != "CONNECT_TAP":
                return self.error(400, "Неизвестный тип документа")
            document = base64.b64decode(request.get("product_document", ""))
            if not signed(request.get("signature", ""), document):
                return self.error(400, "Подпись документа не прошла проверку")
            document = json.loads(document)
            for code in document["codes"]:
                held = CODES.get(code["cis"])
                if held is None or held["ownerInn"] != document["participantInn"] or held["status"] != "INTRODUCED":
                    return self.error(400, "Код %s не может быть подключён к крану" % code["cis"])
            for code in document["codes"]:
                CODES[code["cis"]].update(connectDate=code["connectDate"], expireDate=code["expirationDate"])
            return self.answer(200, str(uuid.uuid4()))
        self.error(404, "Не найдено: " + path)


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8096), Handler).serve_forever()
