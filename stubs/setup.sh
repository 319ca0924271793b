#!/bin/sh
# Run as root: installs what the two parts need on Debian, starts MariaDB with the MIA3 stand-in
# database and adds the ODBC DSN MIAMYSQL_3 (the Admin's default) that reaches it.
set -e
cd "$(dirname "$0")"
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y mono-runtime mono-devel \
  libmono-system-windows-forms4.0-cil mono-4.0-service xvfb xauth poppler-utils dmtx-utils \
  unixodbc odbc-mariadb mariadb-server
service mariadb start
mariadb < mia3.sql
odbcinst -i -s -l -r <<'INI'
[MIAMYSQL_3]
Driver=MariaDB Unicode
Server=localhost
Database=MIA3
User=lima
Password=lima
INI
