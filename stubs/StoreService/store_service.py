#!/usr/bin/env python3
# Stands in for the vendor's online store that sells the upgrade to the XL version
# (UpgradeVersion.vb). No payment can be taken here, so every order is answered unpaid and
# the program stays as it is.
#   POST /purchase  (form fields: productId, upgrade, installId)
#        -> "unpaid <order number>": the order is recorded, no payment was received
# Start: python3 stubs/StoreService/store_service.py [--port 8743]
import itertools
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs

orders = itertools.count(1)


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        length = int(self.headers.get("Content-Length") or 0)
        fields = parse_qs(self.rfile.read(length).decode())
        if self.path != "/purchase" or not fields.get("productId"):
            body, code = b"bad request", 400
        else:
            body, code = ("unpaid %d" % next(orders)).encode(), 200
        self.send_response(code)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    port = int(sys.argv[sys.argv.index("--port") + 1]) if "--port" in sys.argv else 8743
    print("store stand-in on http://127.0.0.1:%d/ (every order unpaid)" % port, flush=True)
    ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()
