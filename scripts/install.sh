#!/usr/bin/env bash
# Installs what GarbeTor's build, host, database and mail sink need (Debian packages). Safe to run again.
set -euo pipefail
pkgs="mono-complete mono-fastcgi-server4 nginx-light mariadb-server python3-aiosmtpd"
missing=""
for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update
  apt-get install -y --no-install-recommends $missing
fi
