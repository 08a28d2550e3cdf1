#!/usr/bin/env python3
"""Stand-in for the licence server: a small HTTP server on 127.0.0.1 that records every request it
gets (method, URL, form body and the answer, tab-separated on one line with the body's line
breaks written as \r and \n, to stdout or the file given) and always refuses it with HTTP 403.
Programs reach it through the http_proxy setting; the address in their code stays.
Usage: server.py PORT [LOGFILE]"""
import http.server, sys

log = open(sys.argv[2], "a") if len(sys.argv) > 2 else sys.stdout


class Refuse(http.server.BaseHTTPRequestHandler):
    def do_request(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0)).decode("utf-8", "replace")
        print(self.command, self.path, body.encode("unicode_escape").decode(), "403 Forbidden", sep="\t", file=log, flush=True)
        self.send_response(403, "Forbidden")
        self.send_header("Content-Length", "0")
        self.end_headers()

    do_GET = do_POST = do_PUT = do_request

    def log_message(self, *args):
        pass


http.server.ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Refuse).serve_forever()
