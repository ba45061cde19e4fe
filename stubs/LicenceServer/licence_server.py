#!/usr/bin/env python3
"""Stand-in for the licence activation web service (SOAP 1.1) that cAttivazione calls.

It answers every activation operation of the ServiceSoap contract, and always refuses: the
result carries no key. Unknown actions get a SOAP fault. Listens on 127.0.0.1.

    python3 stubs/LicenceServer/licence_server.py [port]      (default 8731, as My.Settings says)
"""
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer

NS = "http://www.Ceamsupport.it"
OPERATIONS = {"AttivaProdotto", "AttivaProdottoLicenza", "AttivaProdottoLicenzaSenzaReg",
              "AttivaLicenzaConProdotto", "AttivaLicenzaConProdottoSenzaReg"}
ENVELOPE = ('<s:Envelope xmlns:s="http://schemas.xmlsoap.org/soap/envelope/"><s:Body>{}</s:Body></s:Envelope>')


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        self.rfile.read(int(self.headers.get("Content-Length", 0)))
        action = self.headers.get("SOAPAction", "").strip('"')
        op = action.rsplit("/", 1)[-1]
        if action.startswith(NS + "/") and op in OPERATIONS:
            # Refused: the result element is empty, so the caller gets no activation key.
            body = '<{0}Response xmlns="{1}"><{0}Result></{0}Result></{0}Response>'.format(op, NS)
            status = 200
        else:
            body = ('<s:Fault><faultcode>s:Client</faultcode><faultstring>Unknown action {}</faultstring>'
                    '</s:Fault>').format(action)
            status = 500
        data = ENVELOPE.format(body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)
        print("licence server: {} refused".format(op), file=sys.stderr, flush=True)


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8731
    HTTPServer(("127.0.0.1", port), Handler).serve_forever()
