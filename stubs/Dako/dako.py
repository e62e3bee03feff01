#!/usr/bin/env python3
"""Stand-in for the Dako file-exchange REST service (emulation 11), a server that can't be had.

Listens on 127.0.0.1 only and answers the two calls of the REST client (stubs/Swagger):
  GET  /health                                  -> 200 "OK"
  POST /container/<type>/<version>/<name>       -> stores the body as DIR/<type>/<version>/<name>,
                                                   200 with the container id "<type>/<version>/<name>"
Both need HTTP basic auth with USER:PASSWORD; anything else is answered 401 (so a wrong password
takes the client's error path). Every call is appended to DIR/calls.log.

Start:   python3 stubs/Dako/dako.py PORT DIR USER PASSWORD
Config:  emulation 11 (TALNOTIX_EMU_Dako.xml): FTP_Server = http://127.0.0.1:PORT, FTP_User = USER,
         FTP_PasswordCrypt = the password as FTPEncrypt writes it (the GUI's Emulation form saves it),
         FTP_Port = container type, FTP_Version = container version.
"""
import base64, os, sys, time
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import unquote


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def reply(self, status, text):
        body = text.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def handle_call(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        auth = self.headers.get("Authorization", "")
        ok = auth == "Basic " + base64.b64encode(CREDS.encode("utf-8")).decode()
        parts = [unquote(p) for p in self.path.split("?")[0].strip("/").split("/")]
        if not ok:
            status, text = 401, "Benutzer oder Passwort falsch"
        elif self.command == "GET" and parts == ["health"]:
            status, text = 200, "OK"
        elif self.command == "POST" and len(parts) == 4 and parts[0] == "container" \
                and all(p and p not in (".", "..") and "/" not in p and "\\" not in p for p in parts[1:]):
            folder = os.path.join(DIR, parts[1], parts[2])
            os.makedirs(folder, exist_ok=True)
            with open(os.path.join(folder, parts[3]), "wb") as fh:
                fh.write(body)
            status, text = 200, "/".join(parts[1:])
        else:
            status, text = 404, "unbekannt"
        with open(os.path.join(DIR, "calls.log"), "a") as log:
            log.write("%s\t%s\t%s\t%d\t%d\n" % (time.strftime("%Y-%m-%d %H:%M:%S"), self.command, self.path, len(body), status))
        self.reply(status, text)

    do_GET = do_POST = do_PUT = handle_call

    def log_message(self, *a):
        pass


if __name__ == "__main__":
    port, DIR, CREDS = int(sys.argv[1]), os.path.abspath(sys.argv[2]), sys.argv[3] + ":" + sys.argv[4]
    os.makedirs(DIR, exist_ok=True)
    srv = ThreadingHTTPServer(("127.0.0.1", port), Handler)
    print("Dako stand-in on 127.0.0.1:%d, files in %s" % (srv.server_address[1], DIR), flush=True)
    srv.serve_forever()
