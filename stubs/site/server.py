#!/usr/bin/env python3
"""STAND-IN for the maker's web site, for tests and tries on this machine.

Serves the files of a folder (www/ beside this file, or the one named) over HTTP on 127.0.0.1:
GET and HEAD with Content-Length, 404 for a missing file. A POST (a feedback post) is kept by
appending its path and body as one line to posts.log beside this file, and answered 200.

    python3 stubs/site/server.py PORT [FOLDER]
"""
import functools
import http.server
import os
import sys

HERE = os.path.dirname(os.path.abspath(__file__))


class Handler(http.server.SimpleHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        with open(os.path.join(HERE, "posts.log"), "ab") as log:
            log.write(self.path.encode() + b" " + body + b"\n")
        self.send_response(200)
        self.send_header("Content-Length", "0")
        self.end_headers()


if __name__ == "__main__":
    folder = sys.argv[2] if len(sys.argv) > 2 and sys.argv[2] else os.path.join(HERE, "www")
    server = http.server.ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), functools.partial(Handler, directory=folder))
    server.serve_forever()
