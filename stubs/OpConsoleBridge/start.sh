#!/usr/bin/env bash
# Starts the operator console web-service bridge stand-in on 127.0.0.1 (port $1, default 5314)
# unless it already answers there; returns once it listens.
cd "$(dirname "$0")"
port=${1:-5314}
probe() { (exec 3<>/dev/tcp/127.0.0.1/"$port") 2>/dev/null; }
probe && exit 0
nohup python3 bridge.py "$port" >bridge.out 2>&1 &
for _ in $(seq 50); do probe && exit 0; sleep 0.1; done
echo "bridge stand-in did not start (see stubs/OpConsoleBridge/bridge.out)"; exit 1
