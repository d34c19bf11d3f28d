#!/usr/bin/env python3
# Stand-in for the operator console's web-service bridge (OpConsoleWebServiceBridge-1.0) that
# 007 RemotePolicyLauncher and the LaunchPolicy.aspx page of 008 call to start a policy:
#   GET /OpConsoleWebServiceBridge-1.0/command/startpolicy/{policy ID}?username=..&password=..&{param}={value}...
# starts a new instance of the policy with those parameters and answers its instance id on the
# first line. Each started instance is appended to instances.log beside this file.
# Usage: bridge.py [port]   (listens on 127.0.0.1, port 5314 unless given)
import http.server, json, os, sys, urllib.parse, uuid

PREFIX = "/OpConsoleWebServiceBridge-1.0/command/startpolicy/"
LOG = os.path.join(os.path.dirname(os.path.abspath(__file__)), "instances.log")


class Bridge(http.server.BaseHTTPRequestHandler):
    def do_GET(self):
        url = urllib.parse.urlsplit(self.path)
        policy = urllib.parse.unquote(url.path[len(PREFIX):])
        query = urllib.parse.parse_qsl(url.query, keep_blank_values=True)
        args = dict(query)
        if not url.path.startswith(PREFIX) or not policy or "/" in policy:
            return self.answer(404, "")
        if not args.get("username"):
            return self.answer(401, "")
        instance = str(uuid.uuid4())
        params = {k: v for k, v in query if k not in ("username", "password")}
        with open(LOG, "a") as log:
            log.write(json.dumps({"instance": instance, "policy": policy, "user": args["username"],
                                  "parameters": params}) + "\n")
        self.answer(200, instance)

    def answer(self, status, text):
        body = (text + "\r\n").encode() if text else b""
        self.send_response(status)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 5314
    http.server.ThreadingHTTPServer(("127.0.0.1", port), Bridge).serve_forever()
