#!/usr/bin/env python3
# Stand-in for the vendor's licence server, which confirms a product registration (the
# program's Utilities > Register Your Software, FrmRegistration / RegistrationVm). The real
# server can't be had, so this one confirms nothing: it reads each registration request,
# records it in its log and refuses it. It confirms no key, ever.
# Usage: licence_server.py [port]   (default 8741, on 127.0.0.1; the program's setting
# LicenceServerAddress points here)
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import parse_qs


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        length = int(self.headers.get("Content-Length") or 0)
        form = parse_qs(self.rfile.read(length).decode("utf-8", "replace"))
        key = form.get("ProductKey", [""])[0].strip()
        install = form.get("InstallGuid", [""])[0]
        if self.path.rstrip("/") != "/register":
            self.answer(404, "UNKNOWN Not a licence service address.")
        elif not key:
            self.answer(400, "REFUSED No product key was sent.")
        else:
            self.log_message("registration refused: key %r, installation %r", key, install)
            self.answer(403, "REFUSED The product key %s could not be confirmed for this installation." % key)

    def do_GET(self):
        self.answer(405, "UNKNOWN Registrations are sent with POST to /register.")

    def answer(self, status, text):
        body = text.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8741
    HTTPServer(("127.0.0.1", port), Handler).serve_forever()
