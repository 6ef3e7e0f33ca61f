#!/usr/bin/env bash
# Start script of the stand-in environment (run as root; safe to run again): installs the Debian
# packages it needs when they are missing, makes a self-signed certificate for localhost that the
# system (and so Mono) trusts, starts MariaDB on 127.0.0.1 with the program's schema and the demo
# data, and slapd (the sign-in directory), and makes the demo folders. The servers are left
# running.
set -euo pipefail
HERE="$(cd "$(dirname "$0")" && pwd)"
ROOT="$(dirname "$HERE")"
export DEBIAN_FRONTEND=noninteractive

paquetes=(mono-complete xvfb xauth ca-certificates-mono openssl mariadb-server slapd ldap-utils
          dovecot-pop3d xdg-utils mupdf)
# slapd from Debian is set up by this script, not by the package.
echo "slapd slapd/no_configuration boolean true" | debconf-set-selections
faltan=()
for p in "${paquetes[@]}"; do
  dpkg -s "$p" >/dev/null 2>&1 || faltan+=("$p")
done
if [ ${#faltan[@]} -gt 0 ]; then
  apt-get update -qq
  apt-get install -y -qq "${faltan[@]}" >/dev/null
fi

# The certificate for localhost, trusted by the system; ca-certificates-mono passes it on to Mono.
mkdir -p /etc/bralatro
if [ ! -f /etc/bralatro/localhost.crt ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
    -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" \
    -keyout /etc/bralatro/localhost.key -out /etc/bralatro/localhost.crt 2>/dev/null
fi
if [ ! -f /etc/bralatro/localhost.pfx ]; then
  openssl pkcs12 -export -in /etc/bralatro/localhost.crt -inkey /etc/bralatro/localhost.key \
    -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 \
    -out /etc/bralatro/localhost.pfx -passout pass:bralatro
fi
if ! cmp -s /etc/bralatro/localhost.crt /usr/local/share/ca-certificates/bralatro-localhost.crt; then
  cp /etc/bralatro/localhost.crt /usr/local/share/ca-certificates/bralatro-localhost.crt
  update-ca-certificates >/dev/null 2>&1
fi

# MariaDB: loopback only, LOAD DATA LOCAL on (MySqlBulkCopy), TLS with the localhost certificate.
install -m 600 -o mysql -g mysql /etc/bralatro/localhost.key /etc/mysql/bralatro-localhost.key
cat > /etc/mysql/mariadb.conf.d/90-bralatro.cnf <<'CNF'
[mysqld]
bind-address = 127.0.0.1
local_infile = 1
ssl_cert = /etc/bralatro/localhost.crt
ssl_key = /etc/mysql/bralatro-localhost.key
CNF
if ! mysqladmin ping --silent >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (setsid mysqld_safe >/dev/null 2>&1 &)
  for _ in $(seq 60); do mysqladmin ping --silent >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb < "$ROOT/src/Database/intranet.sql"
mariadb < "$HERE/db/otros_sistemas.sql"
mariadb < "$HERE/db/demo.sql"
mariadb < "$HERE/db/sqlserver.sql"

# slapd: ldaps on 636 and StartTLS on 389, on 127.0.0.1, with the demo people.
if ! ldapsearch -x -H ldap://127.0.0.1:389/ -b "" -s base >/dev/null 2>&1; then
  if [ ! -f /var/lib/bralatro-ldap/data/data.mdb ]; then
    mkdir -p /var/lib/bralatro-ldap/data
    slapadd -f "$HERE/ldap/slapd.conf" -l "$HERE/ldap/demo.ldif" >/dev/null 2>&1
  fi
  slapd -f "$HERE/ldap/slapd.conf" -h "ldap://127.0.0.1:389/ ldaps://127.0.0.1:636/" </dev/null >/dev/null 2>&1
  for _ in $(seq 30); do ldapsearch -x -H ldap://127.0.0.1:389/ -b "" -s base >/dev/null 2>&1 && break; sleep 1; done
fi

# dovecot: pop3s on 995 on 127.0.0.1; the mailbox gets the demo messages once.
buzon=/var/lib/bralatro-mail/facturas@empresa.example/Maildir
if [ ! -d "$buzon" ]; then
  mkdir -p "$buzon/new" "$buzon/cur" "$buzon/tmp"
  n=0
  for m in "$HERE"/mail/mensajes/*.eml; do
    n=$((n + 1)); cp "$m" "$buzon/new/170000000$n.M$n.demo"
  done
fi
cp "$HERE/mail/users" /var/lib/bralatro-mail/users
chown -R mail:mail /var/lib/bralatro-mail
if ! doveadm -c "$HERE/mail/dovecot.conf" service status >/dev/null 2>&1; then
  mkdir -p /run/bralatro-dovecot
  dovecot -c "$HERE/mail/dovecot.conf" </dev/null >/dev/null 2>&1
  for _ in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/995) 2>/dev/null && break; sleep 1; done
fi

# The SMTP stand-in on 587 (STARTTLS, AUTH against the directory), built and run under Mono.
if ! (exec 3<>/dev/tcp/127.0.0.1/587) 2>/dev/null; then
  dotnet build "$HERE/Smtp/ServidorSmtp.vbproj" -nologo -v q -o /opt/bralatro-smtp >/dev/null
  mkdir -p /var/lib/bralatro-smtp/enviados
  setsid mono /opt/bralatro-smtp/ServidorSmtp.exe 587 /etc/bralatro/localhost.pfx bralatro \
    /var/lib/bralatro-smtp/enviados localhost:636 </dev/null >/var/log/bralatro-smtp.log 2>&1 &
  for _ in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/587) 2>/dev/null && break; sleep 1; done
fi

# The SQL Server stand-in on 1433 (TDS), handing each batch to MariaDB, built and run under Mono.
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  dotnet build "$HERE/Tds/ServidorTds.vbproj" -nologo -v q -o /opt/bralatro-tds >/dev/null
  setsid mono /opt/bralatro-tds/ServidorTds.exe 1433 127.0.0.1 3306 </dev/null >/var/log/bralatro-tds.log 2>&1 &
  for _ in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 1; done
fi

# The desktop's default viewer for PDF files (Mono's Process.Start hands documents to xdg-open).
xdg-mime default mupdf.desktop application/pdf

# Demo folders named by lanrato_configuracion (MONO_IOMAP=all maps the backslashes).
mkdir -p /srv/bralatro/previsualizar /srv/bralatro/historicos "/srv/bralatro/facturas/$(date +%Y)"
# QDOC files of the demo documents, in the historic folder and under the document share.
# Each carries the number and date of its lanrato.GENERAL_INDEX row.
for doc_numero_fecha in "DOC0501 F-2026-001 02/11/2026" "DOC0502 77 03/11/2026"; do
  read -r doc numero fecha <<< "$doc_numero_fecha"
  for base in /srv/bralatro/historicos /srv-documentos.example/Quantyca/Repositorio/Repositories/CuentaCliente_19593/Documents; do
    if ! grep -qs '<InvoiceDate>' "$base/$doc/$doc.QDOC"; then
      mkdir -p "$base/$doc"
      printf '%s\r' '<?xml version="1.0" encoding="utf-8"?>' "<Document><Id>$doc</Id><Header><InvoiceNumber>$numero</InvoiceNumber><InvoiceDate>$fecha</InvoiceDate><State01>No contabilizado</State01><Analytic03></Analytic03><Varchar04P></Varchar04P><Varchar06P></Varchar06P><AccountingStatus>Processing</AccountingStatus></Header></Document>" > "$base/$doc/$doc.QDOC"
    fi
  done
done
echo "stubs/start.sh: servers ready"
