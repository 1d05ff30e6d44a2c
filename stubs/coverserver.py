#!/usr/bin/env python3
"""Stand-in for the shop's cover-image server, which can't be had here.

NowBook reaches it as an HTTP proxy (http_proxy=http://127.0.0.1:PORT), so its URLs stay as
written. A GET of .../images/P/<ISBN>.<anything> answers <ISBN>.jpg from FOLDER, and a 1x1
image (what NowBook reads as "no cover there") for an ISBN the folder doesn't hold.

usage: coverserver.py PORT FOLDER
"""
import os
import re
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit

# A 1x1 GIF: image decoders go by content, not by the .jpg name NowBook stores it under.
ONE_PIXEL = bytes.fromhex("47494638396101000100800000ffffff00000021f90401000000002c00000000010001000002024401003b")


class Covers(BaseHTTPRequestHandler):
    def do_GET(self):
        match = re.search(r"/images/P/([^/.]+)\.", urlsplit(self.path).path)
        if not match:
            self.send_error(404)
            return
        cover = os.path.join(self.server.folder, os.path.basename(match.group(1)) + ".jpg")
        body, kind = ONE_PIXEL, "image/gif"
        if os.path.isfile(cover):
            with open(cover, "rb") as file:
                body, kind = file.read(), "image/jpeg"
        self.send_response(200)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Covers)
    server.folder = sys.argv[2]
    server.serve_forever()
