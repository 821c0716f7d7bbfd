#!/usr/bin/env python3
"""Stand-in for an OpenCart shop's database bridge, the script that part 013 posts its SQL to.

It runs the SQL it is posted on a MariaDB database that holds the OpenCart tables the part writes
(schema.sql, prefix oc_, made on start when missing) and answers as the part reads it:
  POST key=KEY&query=SELECT...          -> {"result": [{column: value as text or null}, ...]}
  POST key=KEY&queries=["SQL", ...]     -> runs each in order, {"result": statements run};
                                           a failing statement is skipped and the answer is 500
                                           with {"errors": [...]}
A wrong key is answered 403.
Usage: opencart_bridge.py PORT DATABASE KEY   (listens on 127.0.0.1; MariaDB on 127.0.0.1:3307,
root / telbebex)
"""
import json, os, sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs
import pymysql

PORT, DATABASE, KEY = int(sys.argv[1]), sys.argv[2], sys.argv[3]


def connect(database=DATABASE):
    return pymysql.connect(host="127.0.0.1", port=3307, user="root", password="telbebex", database=database,
                           charset="utf8mb4", autocommit=False)


def text(value):
    if value is None:
        return None
    return value.decode() if isinstance(value, bytes) else str(value)


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, data):
        body = json.dumps(data).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_POST(self):
        form = parse_qs(self.rfile.read(int(self.headers.get("Content-Length", 0))).decode(), keep_blank_values=True)
        if form.get("key", [""])[0] != KEY:
            return self.answer(403, {"error": "wrong key"})
        with connect() as db, db.cursor() as cursor:
            if "query" in form:
                try:
                    cursor.execute(form["query"][0])
                except pymysql.MySQLError as e:
                    return self.answer(500, {"error": str(e)})
                names = [c[0] for c in cursor.description or []]
                return self.answer(200, {"result": [dict(zip(names, map(text, row))) for row in cursor.fetchall()]})
            errors, statements = [], json.loads(form.get("queries", ["[]"])[0])
            for statement in statements:
                try:
                    cursor.execute(statement)
                except pymysql.MySQLError as e:
                    errors.append(str(e) + ": " + statement)
            db.commit()
            if errors:
                sys.stderr.write("\n".join(errors) + "\n")
                return self.answer(500, {"errors": errors})
            return self.answer(200, {"result": len(statements)})


if __name__ == "__main__":
    with connect(None) as db, db.cursor() as cursor:
        cursor.execute("CREATE DATABASE IF NOT EXISTS `%s` CHARACTER SET utf8mb4" % DATABASE)
        cursor.execute("USE `%s`" % DATABASE)
        with open(os.path.join(os.path.dirname(os.path.abspath(__file__)), "schema.sql"), encoding="utf-8") as schema:
            for statement in schema.read().split(";"):
                if statement.strip():
                    cursor.execute(statement)
        db.commit()
    ThreadingHTTPServer(("127.0.0.1", PORT), Handler).serve_forever()
