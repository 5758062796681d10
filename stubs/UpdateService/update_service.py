#!/usr/bin/env python3
# Stands in for the vendor's update web service that the program's update check
# (UpdateCheck/UpdateChecker.vb) and its download window (Downloading.vb) ask.
#
# It serves the release files found in a folder, one subfolder a product id:
#   releases/<productId>/<Name>_<version>.msi
#   GET /latest?productId=N   -> the newest release of product N, named <Name>_<version>_<md5>.msi
#                                (the MD5 of the file's bytes), or an empty answer when there is none
#   GET /download/<that name> -> the file's bytes
# Start:   python3 stubs/UpdateService/update_service.py [--port 8742] [--releases DIR]
# Publish: python3 stubs/UpdateService/update_service.py publish <productId> <Name> <version>
#          (writes a stand-in installer file for that release into the releases folder)
import hashlib
import os
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, unquote, urlparse

HERE = os.path.dirname(os.path.abspath(__file__))


def version_key(text):
    return tuple(int(p) if p.isdigit() else 0 for p in text.split("."))


def releases_of(folder, product_id):
    """(version, path, served name) of each release file of the product."""
    found = []
    pdir = os.path.join(folder, str(product_id))
    if not os.path.isdir(pdir):
        return found
    for fname in os.listdir(pdir):
        stem, ext = os.path.splitext(fname)
        parts = stem.split("_")
        if ext.lower() != ".msi" or len(parts) != 2:
            continue
        path = os.path.join(pdir, fname)
        with open(path, "rb") as f:
            md5 = hashlib.md5(f.read()).hexdigest()
        found.append((parts[1], path, "%s_%s_%s.msi" % (parts[0], parts[1], md5)))
    return found


def make_handler(folder):
    class Handler(BaseHTTPRequestHandler):
        def answer(self, code, body, ctype="text/plain; charset=utf-8"):
            self.send_response(code)
            self.send_header("Content-Type", ctype)
            self.send_header("Content-Length", str(len(body)))
            self.end_headers()
            self.wfile.write(body)

        def do_GET(self):
            url = urlparse(self.path)
            if url.path == "/latest":
                pid = parse_qs(url.query).get("productId", [""])[0]
                rel = releases_of(folder, pid)
                newest = max(rel, key=lambda r: version_key(r[0]))[2] if rel else ""
                return self.answer(200, newest.encode())
            if url.path.startswith("/download/"):
                name = unquote(url.path[len("/download/"):])
                for pid in os.listdir(folder) if os.path.isdir(folder) else []:
                    for _, path, served in releases_of(folder, pid):
                        if served == name:
                            with open(path, "rb") as f:
                                return self.answer(200, f.read(), "application/octet-stream")
            return self.answer(404, b"not found")

    return Handler


def main(argv):
    folder = os.path.join(HERE, "releases")
    if argv[:1] == ["publish"]:
        pid, name, version = argv[1:4]
        os.makedirs(os.path.join(folder, pid), exist_ok=True)
        path = os.path.join(folder, pid, "%s_%s.msi" % (name, version))
        with open(path, "w") as f:
            f.write("Stand-in installer: %s version %s (product %s)\n" % (name, version, pid))
        print(path)
        return
    port = 8742
    if "--port" in argv:
        port = int(argv[argv.index("--port") + 1])
    if "--releases" in argv:
        folder = argv[argv.index("--releases") + 1]
    server = ThreadingHTTPServer(("127.0.0.1", port), make_handler(folder))
    print("update service stand-in on http://127.0.0.1:%d/ serving %s" % (port, folder), flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main(sys.argv[1:])
