#!/usr/bin/env bash
# Starts the store: builds, then MariaDB (creating and seeding the database when new), the mail sink, the service
# stand-in, fastcgi-mono-server4 and nginx on http://127.0.0.1:8080/. Everything lives under run/ (git-ignored);
# each process id is kept in run/*.pid for scripts/stop.sh. Safe to run again. --no-build skips the build.
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$PWD
RUN=$ROOT/run
SRC=$ROOT/src
URL=http://127.0.0.1:8080/
mkdir -p "$RUN/mail/new" "$RUN/mail/cur" "$RUN/mail/tmp" "$RUN/nginx-tmp"
# Folders the site writes uploads into (product images, swatches, download files). The code spells the swatch
# folder Images/Swatches, images/Swatches and images\swatches, and Mono folds no case: the last two are links to the
# first, so every spelling reaches one folder.
mkdir -p "$SRC/images/products" "$SRC/Images/Swatches" "$SRC/files"
ln -sfn ../Images/Swatches "$SRC/images/Swatches"
ln -sfn ../Images/Swatches "$SRC/images/swatches"

alive() { [ -f "$RUN/$1.pid" ] && kill -0 "$(cat "$RUN/$1.pid")" 2>/dev/null; }
free() { ! (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null || { echo "Port $1 is taken by another program." >&2; exit 1; }; }
login() {
  echo "GarbeTor: $URL  (back office: ${URL}admin/login.aspx)"
  echo "Admin login: admin@example.com / admin    Mail sink: run/mail/new/    Stop: scripts/stop.sh"
}

if alive mariadb && alive mailsink && alive fastcgi && alive nginx && { [ ! -f scripts/services.sh ] || alive services; }; then
  echo "Already running."
  login
  exit 0
fi

[ "${1:-}" = "--no-build" ] || bash scripts/build.sh

# ---- MariaDB: own data folder run/mysql, 127.0.0.1:3306, socket in run/
if ! alive mariadb; then
  free 3306
  cat > "$RUN/my.cnf" <<EOF
[mysqld]
user=root
datadir=$RUN/mysql
socket=$RUN/mysqld.sock
pid-file=$RUN/mariadb.pid
log-error=$RUN/mariadb.log
bind-address=127.0.0.1
port=3306
skip-name-resolve
lower_case_table_names=1
character-set-server=utf8mb4
collation-server=utf8mb4_unicode_ci
innodb_buffer_pool_size=64M
performance_schema=OFF
[client]
socket=$RUN/mysqld.sock
user=root
EOF
  if [ ! -d "$RUN/mysql/mysql" ]; then
    mariadb-install-db --defaults-file="$RUN/my.cnf" --auth-root-authentication-method=normal \
      --skip-test-db > "$RUN/mariadb-install.log" 2>&1 || { cat "$RUN/mariadb-install.log"; exit 1; }
  fi
  setsid mariadbd --defaults-file="$RUN/my.cnf" > /dev/null 2>&1 < /dev/null &
  for _ in $(seq 60); do
    mariadb-admin --defaults-file="$RUN/my.cnf" ping > /dev/null 2>&1 && break
    sleep 1
  done
  mariadb-admin --defaults-file="$RUN/my.cnf" ping > /dev/null || { tail -20 "$RUN/mariadb.log"; exit 1; }
  echo "MariaDB started (127.0.0.1:3306, data in run/mysql)."
fi
SQL="mariadb --defaults-file=$RUN/my.cnf"
if [ -z "$($SQL -N -e "SHOW DATABASES LIKE 'garbetor'")" ]; then
  $SQL -e "CREATE DATABASE garbetor CHARACTER SET utf8mb4 COLLATE utf8mb4_unicode_ci;
    CREATE USER IF NOT EXISTS 'garbetor'@'%' IDENTIFIED BY 'garbetor';
    GRANT ALL PRIVILEGES ON garbetor.* TO 'garbetor'@'%';"
  if ! $SQL garbetor < "$SRC/App_Data/schema.sql" || ! $SQL garbetor < "$SRC/App_Data/seed.sql"; then
    $SQL -e "DROP DATABASE garbetor"
    echo "Loading src/App_Data/schema.sql / seed.sql failed." >&2
    exit 1
  fi
  echo "Database garbetor created from src/App_Data/schema.sql and seed.sql."
fi

# ---- Mail sink on 127.0.0.1:25: each message is kept as a file in run/mail/new/ (Maildir)
if ! alive mailsink; then
  free 25
  setsid /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox "$RUN/mail" \
    > "$RUN/mailsink.log" 2>&1 < /dev/null &
  echo $! > "$RUN/mailsink.pid"
  echo "Mail sink started (127.0.0.1:25)."
fi

# ---- Service stand-in (stubs/Services) on 127.0.0.1:8081: scripts/services.sh runs it in the foreground
if [ -f scripts/services.sh ] && ! alive services; then
  setsid bash scripts/services.sh > "$RUN/services.log" 2>&1 < /dev/null &
  echo $! > "$RUN/services.pid"
  echo "Service stand-in started (127.0.0.1:8081)."
fi

# ---- ASP.NET under Mono (FastCGI on 127.0.0.1:9000); MONO_IOMAP=all maps the code's "\" path separators
if ! alive fastcgi; then
  free 9000
  MONO_IOMAP=all setsid fastcgi-mono-server4 --applications="/:$SRC/" --socket=tcp:127.0.0.1:9000 \
    --logfile="$RUN/fastcgi.log" --loglevels=Standard > "$RUN/fastcgi.out" 2>&1 < /dev/null &
  echo $! > "$RUN/fastcgi.pid"
  echo "fastcgi-mono-server4 started (127.0.0.1:9000)."
fi

# ---- nginx on 127.0.0.1:8080
if ! alive nginx; then
  free 8080
  sed -e "s#@RUN@#$RUN#g" -e "s#@SRC@#$SRC#g" scripts/nginx.conf > "$RUN/nginx.conf"
  nginx -c "$RUN/nginx.conf" -p "$RUN" -e "$RUN/nginx-error.log"
  echo "nginx started (127.0.0.1:8080)."
fi

# ---- wait until the site answers (the first request compiles the pages)
for _ in $(seq 180); do
  code=$(curl -s -o /dev/null -m 60 -w '%{http_code}' "$URL" || true)
  case $code in 000|502|503|504) sleep 1 ;; *) break ;; esac
done
case $code in
  000|502|503|504) echo "The site does not answer at $URL (HTTP $code); see run/fastcgi.log, run/nginx-error.log." >&2
                   exit 1 ;;
esac
echo "Site answers (HTTP $code)."
if [ -f scripts/services.sh ]; then   # the stand-in builds itself on its first start
  for _ in $(seq 180); do curl -s -o /dev/null -m 5 "http://127.0.0.1:8081/control/state?gateway=paypal" && break; sleep 1; done
fi
login
