#!/usr/bin/env python3
"""Stand-in for the update download site: serves the files of FOLDER (ahorcalinkuppatch.txt and
ahorcalinkuppatch.zip) on http://127.0.0.1:PORT/, a plain static server.

    python3 stubs/update_site.py PORT FOLDER
"""
import functools, sys
from http.server import SimpleHTTPRequestHandler, ThreadingHTTPServer

port, folder = int(sys.argv[1]), sys.argv[2]
server = ThreadingHTTPServer(('127.0.0.1', port), functools.partial(SimpleHTTPRequestHandler, directory=folder))
print(f'Update site stand-in on http://127.0.0.1:{port}/, files of {folder}', flush=True)
server.serve_forever()
