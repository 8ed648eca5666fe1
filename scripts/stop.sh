#!/usr/bin/env bash
# Stops what scripts/start.sh started, by the process ids it recorded in run/*.pid.
cd "$(dirname "$0")/.."
RUN=$PWD/run
for name in nginx fastcgi services mailsink mariadb; do
  f=$RUN/$name.pid
  [ -f "$f" ] || continue
  pid=$(cat "$f")
  if kill -0 "$pid" 2>/dev/null; then
    # Processes started with setsid lead their own group (a wrapper and its child end together).
    if [ "$(ps -o pgid= -p "$pid" | tr -d ' ')" = "$pid" ]; then kill -TERM -- "-$pid" 2>/dev/null; else kill -TERM "$pid"; fi
    for _ in $(seq 60); do kill -0 "$pid" 2>/dev/null || break; sleep 0.5; done
    kill -0 "$pid" 2>/dev/null && kill -KILL -- "-$pid" 2>/dev/null
    echo "Stopped $name ($pid)."
  fi
  rm -f "$f"
done
