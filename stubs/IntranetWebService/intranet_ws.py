#!/usr/bin/env python3
# Stand-in for the intranet web service, another host that can't be had, which 005's UtilCommon calls at the setting
# Intranet_WS_Root (task CleanUpIntranetFiles): Document/GetDocumentsToCleanUp lists the files under a path of the
# intranet's document folder, per folder; Document/DeletePhysicalFiles deletes the files it is given.
# Usage: intranet_ws.py <port> <document folder>
import json, os, sys, urllib.parse
from http.server import BaseHTTPRequestHandler, HTTPServer

ROOT = sys.argv[2]


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        form = urllib.parse.parse_qs(self.rfile.read(int(self.headers.get("Content-Length", 0))).decode("utf-8"))
        if self.path.endswith("/Document/GetDocumentsToCleanUp"):
            documents = {}
            for folder, _, files in os.walk(os.path.join(ROOT, form.get("Path", [""])[0].strip("/"))):
                if files:
                    documents["/" + os.path.relpath(folder, ROOT).replace(os.sep, "/") + "/"] = sorted(files)
            answer = {"IsSuccess": True, "Documents": documents}
        elif self.path.endswith("/Document/DeletePhysicalFiles"):
            answer = []
            for resource in json.loads(form["Content"][0]):
                path = os.path.join(ROOT, (resource.get("Path") or "").strip("/"), resource["FileName"])
                deleted = os.path.isfile(path)
                if deleted:
                    os.remove(path)
                answer.append({"PublishedPageId": resource.get("PublishedPageId", 0), "ObjId": resource.get("ObjId", 0),
                               "DeleteStatus": 3 if deleted else 2})
        else:
            self.send_error(404)
            return
        body = json.dumps(answer).encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


HTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
