# Test FTP server for RalreVan (pyftpdlib, from Debian's packages): serves a small folder on 127.0.0.1
# to user "tester", password "geheim": plain FTP on 2121, AUTH TLS on 2122, implicit TLS on 2990.
# Start: /usr/bin/python3 tests/ftpserver.py [folder]
import os, subprocess, sys, tempfile
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler, TLS_FTPHandler
from pyftpdlib.servers import FTPServer

root = sys.argv[1] if len(sys.argv) > 1 else os.path.join(tempfile.gettempdir(), "ralrevan-ftp")
for folder in ("", "dokumente", "dokumente/archiv", "bilder"):
    os.makedirs(os.path.join(root, folder), exist_ok=True)
for name, data in (("liesmich.txt", b"Hallo vom FTP Server\n"), ("daten.bin", bytes(range(256)) * 40),
                   ("dokumente/brief.txt", b"Sehr geehrte Damen und Herren\n"),
                   ("dokumente/archiv/alt.txt", b"alt\n"), ("bilder/leer.txt", b"")):
    with open(os.path.join(root, name), "wb") as f:
        f.write(data)
cert = os.path.join(root + "-cert.pem")
if not os.path.exists(cert):
    subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "30", "-subj", "/CN=127.0.0.1",
                    "-keyout", cert, "-out", cert], check=True, capture_output=True)

authorizer = DummyAuthorizer()
authorizer.add_user("tester", "geheim", root, perm="elradfmwMT")

class Plain(FTPHandler):
    pass

class Explicit(TLS_FTPHandler):
    pass

class Implicit(TLS_FTPHandler):
    def handle(self):
        self.secure_connection(self.ssl_context)  # TLS from the first byte

    def handle_ssl_established(self):
        TLS_FTPHandler.handle(self)

for handler, port in ((Plain, 2121), (Explicit, 2122), (Implicit, 2990)):
    handler.authorizer = authorizer
    handler.passive_ports = range(30000 + (port % 10) * 100, 30100 + (port % 10) * 100)
    handler.certfile = cert
    server = FTPServer(("127.0.0.1", port), handler)
print("FTP server on 127.0.0.1:2121 (plain), 2122 (AUTH TLS), 2990 (implicit TLS), folder", root, flush=True)
server.serve_forever()  # one loop serves all three
