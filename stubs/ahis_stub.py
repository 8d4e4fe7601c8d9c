#!/usr/bin/env python3
"""Stand-in for the AHIS server's upload page, for running and testing ObneBex here.

Listens on 127.0.0.1 only. At /BELLATRA/uploadfile.aspx?upfileurl=NAME it takes the multipart
upload that My.Computer.Network.UploadFile sends and keeps the file as FOLDER/NAME/<file name>.

    python3 stubs/ahis_stub.py PORT FOLDER
"""
import os, re, sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qs


def parts(content_type, body):
    """(file name, data) of each file part of a multipart/form-data body."""
    boundary = re.search(r'boundary="?([^";]+)"?', content_type or '')
    if not boundary:
        return
    for part in body.split(b'--' + boundary.group(1).encode())[1:-1]:
        head, _, data = part.partition(b'\r\n\r\n')
        name = re.search(rb'filename="([^"]*)"', head)
        if name:
            yield os.path.basename(name.group(1).decode('utf-8', 'replace')), data[:-2]


def handler(folder):
    class Handler(BaseHTTPRequestHandler):
        def answer(self, status, text):
            data = text.encode()
            self.send_response(status)
            self.send_header('Content-Type', 'text/plain')
            self.send_header('Content-Length', str(len(data)))
            self.end_headers()
            self.wfile.write(data)

        def do_POST(self):
            url = urlsplit(self.path)
            body = self.rfile.read(int(self.headers.get('Content-Length') or 0))
            if url.path != '/BELLATRA/uploadfile.aspx':
                return self.answer(404, 'Not Found')
            name = parse_qs(url.query).get('upfileurl', [''])[0]
            target = os.path.realpath(os.path.join(folder, name))
            if not name or not target.startswith(os.path.realpath(folder) + os.sep):
                return self.answer(400, 'Bad upfileurl')
            saved = 0
            for file_name, data in parts(self.headers.get('Content-Type'), body):
                os.makedirs(target, exist_ok=True)
                with open(os.path.join(target, file_name), 'wb') as f:
                    f.write(data)
                saved += 1
            self.answer(200 if saved else 400, f'{saved} file(s) saved')

    return Handler


def main():
    port, folder = int(sys.argv[1]), sys.argv[2]
    os.makedirs(folder, exist_ok=True)
    server = ThreadingHTTPServer(('127.0.0.1', port), handler(folder))
    print(f'AHIS stand-in on http://127.0.0.1:{port}/BELLATRA/, uploads in {folder}', flush=True)
    server.serve_forever()


if __name__ == '__main__':
    sys.exit(main())
