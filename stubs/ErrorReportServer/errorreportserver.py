#!/usr/bin/env python3
"""Stand-in for the ClubTelbebex error-report server, which cannot be had.

ClubTelbebexClient (001) posts each report, an ErrorReportingError as UTF-8 XML, to
<ClubTelbebexUrl>ErrorReporting. This server keeps each such report as one file in the folder
named on the command line (report-0001.xml, report-0002.xml, ...) and answers 200 with the
file's name. A body that is not XML gets 400, any other address 404.

    python3 stubs/ErrorReportServer/errorreportserver.py FOLDER [PORT]    (port 8731 by default)
"""
import os
import sys
import threading
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


class ReportHandler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"
    lock = threading.Lock()
    folder = "."

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if self.path.rstrip("/") != "/ErrorReporting":
            return self.answer(404, "no such end point: " + self.path)
        try:
            ET.fromstring(body)
        except ET.ParseError as e:
            return self.answer(400, "the report is not XML: %s" % e)
        with self.lock:
            number = 1
            while os.path.exists(os.path.join(self.folder, "report-%04d.xml" % number)):
                number += 1
            name = "report-%04d.xml" % number
            with open(os.path.join(self.folder, name), "wb") as f:
                f.write(body)
        self.answer(200, name)

    def answer(self, code, text):
        data = text.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)


if __name__ == "__main__":
    if len(sys.argv) < 2:
        sys.exit(__doc__)
    ReportHandler.folder = sys.argv[1]
    os.makedirs(ReportHandler.folder, exist_ok=True)
    port = int(sys.argv[2]) if len(sys.argv) > 2 else 8731
    ThreadingHTTPServer(("localhost", port), ReportHandler).serve_forever()
