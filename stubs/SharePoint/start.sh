#!/usr/bin/env bash
# Starts the SharePoint stand-in (sharepoint.py) on 127.0.0.1:${SP_PORT:-8731} unless it already answers.
cd "$(dirname "$0")"
port=${SP_PORT:-8731}
up() { curl -s -o /dev/null "http://127.0.0.1:$port/"; }
up && exit 0
nohup python3 sharepoint.py "$port" >/tmp/sharepoint-stand-in.log 2>&1 &
for _ in $(seq 50); do up && exit 0; sleep 0.2; done
echo "SharePoint stand-in did not start (see /tmp/sharepoint-stand-in.log)" >&2; exit 1
