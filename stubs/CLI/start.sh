#!/usr/bin/env bash
# Starts the stand-ins of 001's CLI runtime: Debian's sshd on 127.0.0.1:22 with key login for root,
# and opsshclient.exe where RunSshCommandBase looks for it. Under Mono the Common Program Files folder
# is "", so that path is relative to the working directory; Mono checks the name as written (with
# backslashes) and runs it with slashes, so both are made, in each directory given (default: the
# repository root).
set -eu
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p /run/sshd ~/.ssh && chmod 700 ~/.ssh
ssh-keygen -A >/dev/null
[ -f ~/.ssh/id_ed25519 ] || ssh-keygen -q -t ed25519 -N '' -f ~/.ssh/id_ed25519
grep -qF "$(cat ~/.ssh/id_ed25519.pub)" ~/.ssh/authorized_keys 2>/dev/null || cat ~/.ssh/id_ed25519.pub >> ~/.ssh/authorized_keys
(exec 3<>/dev/tcp/127.0.0.1/22) 2>/dev/null || /usr/sbin/sshd -o ListenAddress=127.0.0.1
ssh-keygen -F 127.0.0.1 >/dev/null 2>&1 || ssh-keyscan 127.0.0.1 >> ~/.ssh/known_hosts 2>/dev/null
ssh -o BatchMode=yes root@127.0.0.1 true
path='Pellelix Software\Pellelix Integration Server\Extensions\Support\SSH\opsshclient.exe'
for dir in "${@:-$here/../..}"; do
    mkdir -p "$dir/$(dirname "${path//\\//}")"
    ln -sf "$here/opsshclient.exe" "$dir/${path//\\//}"
    ln -sf "$here/opsshclient.exe" "$dir/$path"
done
