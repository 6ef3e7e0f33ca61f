#!/usr/bin/env bash
# Start script of the stand-in environment (run as root; safe to run again): installs the Debian
# packages it needs when they are missing, starts MariaDB on 127.0.0.1 with the program's schema
# and the demo data, and makes the demo folders. The servers are left running.
set -euo pipefail
HERE="$(cd "$(dirname "$0")" && pwd)"
ROOT="$(dirname "$HERE")"
export DEBIAN_FRONTEND=noninteractive

paquetes=(mono-complete xvfb xauth ca-certificates-mono mariadb-server)
faltan=()
for p in "${paquetes[@]}"; do
  dpkg -s "$p" >/dev/null 2>&1 || faltan+=("$p")
done
if [ ${#faltan[@]} -gt 0 ]; then
  apt-get update -qq
  apt-get install -y -qq "${faltan[@]}" >/dev/null
fi

# MariaDB: loopback only, LOAD DATA LOCAL on (MySqlBulkCopy).
cat > /etc/mysql/mariadb.conf.d/90-bralatro.cnf <<'CNF'
[mysqld]
bind-address = 127.0.0.1
local_infile = 1
CNF
if ! mysqladmin ping --silent >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (setsid mysqld_safe >/dev/null 2>&1 &)
  for _ in $(seq 60); do mysqladmin ping --silent >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb < "$ROOT/src/Database/intranet.sql"
mariadb < "$HERE/db/otros_sistemas.sql"
mariadb < "$HERE/db/demo.sql"

# Demo folders named by lanrato_configuracion (MONO_IOMAP=all maps the backslashes).
mkdir -p /srv/bralatro/previsualizar /srv/bralatro/historicos "/srv/bralatro/facturas/$(date +%Y)"
echo "stubs/start.sh: servers ready"
