#!/usr/bin/env python3
"""Stand-in for the maker's update server behind VersionCheckUrl (fenvibex.VersionCheck.Core.CheckVersion).

It is not the maker's server: a small HTTP server on 127.0.0.1 that answers version checks from a
folder of published versions laid out as  <folder>/<application id>/<platform>/<version>/<setup file>
(with an optional notes.txt beside the setup file holding the release notes).

  python3 updateserver.py <port> [<folder>]        (the folder defaults to ./versions beside this script)

  GET /versioncheck?app=<id>&platform=<Platform>   -> 200 <VersionInfo> XML of the highest version, 404 when unknown
  GET /files/<id>/<platform>/<version>/<file>      -> the setup file

VersionCheckUrl is then http://127.0.0.1:<port>/versioncheck
"""
import hashlib
import os
import sys
import datetime
from http.server import HTTPServer, BaseHTTPRequestHandler
from urllib.parse import urlparse, parse_qs, unquote
from xml.sax.saxutils import escape

ROOT = os.path.abspath(sys.argv[2] if len(sys.argv) > 2 else os.path.join(os.path.dirname(__file__), "versions"))


def child(folder, name):
    """The entry of folder whose name matches name regardless of case, or None."""
    if os.path.isdir(folder):
        for entry in os.listdir(folder):
            if entry.lower() == name.lower().strip("{}"):
                return os.path.join(folder, entry)
    return None


def version_key(name):
    try:
        return tuple(int(p) for p in name.split("."))
    except ValueError:
        return None


def sha512(path):
    """In the form fenvibex.DataTools.CSecurity.FileHashSHA512 writes: lower-case hex bytes joined by '-'."""
    h = hashlib.sha512()
    with open(path, "rb") as f:
        for block in iter(lambda: f.read(65536), b""):
            h.update(block)
    return "-".join("%02x" % b for b in h.digest())


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlparse(self.path)
        if url.path.endswith("/versioncheck"):
            self.check(parse_qs(url.query))
        elif "/files/" in url.path:
            path = os.path.abspath(os.path.join(ROOT, unquote(url.path.split("/files/", 1)[1])))
            if path.startswith(ROOT + os.sep) and os.path.isfile(path):
                with open(path, "rb") as f:
                    self.answer(200, f.read(), "application/octet-stream")
            else:
                self.answer(404, b"not found", "text/plain")
        else:
            self.answer(404, b"not found", "text/plain")

    def check(self, query):
        folder = child(ROOT, query.get("app", [""])[0])
        folder = folder and child(folder, query.get("platform", [""])[0])
        versions = [v for v in (os.listdir(folder) if folder else []) if version_key(v) is not None]
        files = []
        if versions:
            version = max(versions, key=version_key)
            vfolder = os.path.join(folder, version)
            files = [f for f in sorted(os.listdir(vfolder)) if f != "notes.txt"]
        if not files:
            self.answer(404, b"application not supported", "text/plain")
            return
        setup = os.path.join(vfolder, files[0])
        notes = os.path.join(vfolder, "notes.txt")
        notes = open(notes, encoding="utf-8").read().strip() if os.path.isfile(notes) else ""
        uploaded = datetime.datetime.fromtimestamp(os.path.getmtime(setup)).strftime("%Y-%m-%dT%H:%M:%S")
        rel = os.path.relpath(setup, ROOT).replace(os.sep, "/")
        xml = ("<VersionInfo><Version>%s</Version><UploadDate>%s</UploadDate><UserNotes>%s</UserNotes>"
               "<FileSHA512>%s</FileSHA512><FileName>files/%s</FileName></VersionInfo>"
               % (version, uploaded, escape(notes), sha512(setup), escape(rel)))
        self.answer(200, xml.encode("utf-8"), "text/xml; charset=utf-8")

    def answer(self, status, body, kind):
        self.send_response(status)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    HTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
