#!/usr/bin/env bash
# Installs what MT2421 needs (Mono, PostgreSQL, Xvfb, Japanese fonts, CUPS with CUPS-PDF),
# starts PostgreSQL and CUPS, creates the database DB (default mt2421) from db/ when it is
# missing, and builds the program.
set -euo pipefail
cd "$(dirname "$0")/.."
DB=${DB:-mt2421}
need=()
for p in mono-complete postgresql xvfb xauth fonts-ipafont-gothic cups printer-driver-cups-pdf; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
service postgresql start >/dev/null
service cups start >/dev/null 2>&1 || cupsd
for i in $(seq 1 30); do lpstat -r >/dev/null 2>&1 && break; sleep 1; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
for i in $(seq 1 30); do su postgres -c "pg_isready -q" && break; sleep 1; done
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname='mt2421'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"CREATE ROLE mt2421 LOGIN PASSWORD 'mt2421'\""
if ! su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname='$DB'\"" | grep -q 1; then
  su postgres -c "createdb -O mt2421 $DB"
  PGPASSWORD=mt2421 psql -h localhost -U mt2421 -d "$DB" -q -v ON_ERROR_STOP=1 -f db/schema.sql
fi
dotnet build src/MT2421.vbproj -nologo -v q
