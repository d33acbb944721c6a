#!/usr/bin/env python3
# Stand-in for the licence web service that il/co/drarario/license/MJlicense.vb calls: a SOAP 1.1
# (document/literal, wrapped) server on 127.0.0.1 answering CheckLicense, ActivateLicense and
# newClient, always refusing (newClient with an empty answer: no client id).
# Usage: python3 lc.py PORT (started by ./start).
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

NS = "drarario.co.il.license"
ANSWERS = {
    "CheckLicense": "<CheckLicenseResult>false</CheckLicenseResult><msg>Licence refused</msg>",
    "ActivateLicense": "<ActivateLicenseResult>Activation refused</ActivateLicenseResult>",
    "newClient": "<newClientResult></newClientResult>",
}


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        self.rfile.read(int(self.headers.get("Content-Length") or 0))
        method = self.headers.get("SOAPAction", "").strip('"').rsplit("/", 1)[-1]
        if method in ANSWERS:
            status, body = 200, f'<{method}Response xmlns="{NS}">{ANSWERS[method]}</{method}Response>'
        else:
            status, body = 500, "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Unknown method</faultstring></soap:Fault>"
        data = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                f"<soap:Body>{body}</soap:Body></soap:Envelope>").encode()
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
