#!/usr/bin/env bash
# Stand-in for Windows admin shares (\\server\c$\...) used by 009. Under MONO_IOMAP=all Mono reads
# '\' as a separator, so \\server\c$\dir is /server/c$/dir: each server name given (default
# localhost) becomes /<server>, a link to the one folder /srv/adminshares whose c$ stands for
# drive C: of this machine. Usage: bash stubs/AdminShares/start.sh [server ...]
set -e
mkdir -p '/srv/adminshares/c$'
for server in "${@:-localhost}"; do ln -sfn /srv/adminshares "/$server"; done
