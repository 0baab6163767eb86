#!/bin/bash
# Prepares this machine (Debian 12, as root) for building, running and testing extSolreNex:
# installs the missing Debian packages, starts a MariaDB of its own on 127.0.0.1:3306 (when none
# answers there), and loads src/schema.sql into a new empty database `dbo`.
# Safe to run again: it installs and starts only what is missing, and always recreates `dbo`.
set -euo pipefail
cd "$(dirname "$0")"

# Debian packages, each with a file that shows it is installed.
declare -A PKG=(
  [mono-complete]=/usr/bin/mono
  [xvfb]=/usr/bin/Xvfb
  [xauth]=/usr/bin/xauth
  [mariadb-server]=/usr/sbin/mariadbd
  [fonts-dejavu-core]=/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf
  [poppler-utils]=/usr/bin/pdftotext
  [xdg-utils]=/usr/bin/xdg-open
)
missing=()
for p in "${!PKG[@]}"; do [ -e "${PKG[$p]}" ] || missing+=("$p"); done
if [ ${#missing[@]} -gt 0 ]; then
  echo "setup: installing ${missing[*]}"
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -q
  apt-get install -y -q --no-install-recommends "${missing[@]}"
  # The package may have started Debian's own server on port 3306 (default data directory).
  if [[ " ${missing[*]} " == *" mariadb-server "* ]]; then /etc/init.d/mariadb stop >/dev/null 2>&1 || true; fi
fi

# A data directory of our own, initialised with lower_case_table_names=1 (the option only works
# on a data directory created with it); the server runs without any option file.
BASE=/var/lib/solrenex-mariadb
SOCK=$BASE/mysqld.sock
OPTS=(--no-defaults --datadir=$BASE/data --lower-case-table-names=1)
if [ ! -d $BASE/data/mysql ]; then
  echo "setup: initialising $BASE/data"
  rm -rf $BASE && mkdir -p $BASE && chown mysql:mysql $BASE
  mariadb-install-db "${OPTS[@]}" --user=mysql --skip-test-db --auth-root-authentication-method=socket >$BASE/install.log 2>&1 \
    || { cat $BASE/install.log; exit 1; }
fi

alive() { mariadb-admin --no-defaults --protocol=tcp -h127.0.0.1 -P3306 -uping --connect-timeout=2 ping >/dev/null 2>&1; }
if ! alive; then
  echo "setup: starting MariaDB"
  setsid mariadbd "${OPTS[@]}" --user=mysql --bind-address=127.0.0.1 --port=3306 --socket=$SOCK \
    --pid-file=$BASE/mysqld.pid --log-error=$BASE/error.log </dev/null >/dev/null 2>&1 &
  for _ in $(seq 120); do alive && break; sleep 0.5; done
  alive || { echo "setup: MariaDB did not start, see $BASE/error.log"; tail -20 $BASE/error.log; exit 1; }
fi
[ -S $SOCK ] || { echo "setup: a server answers on 127.0.0.1:3306 that this script did not start; stop it first"; exit 1; }

# User, and a new empty `dbo` holding the schema.
mariadb --no-defaults --socket=$SOCK -uroot <<SQL
CREATE USER IF NOT EXISTS 'solrenex'@'127.0.0.1' IDENTIFIED BY 'solrenex';
CREATE USER IF NOT EXISTS 'solrenex'@'localhost' IDENTIFIED BY 'solrenex';
GRANT ALL PRIVILEGES ON dbo.* TO 'solrenex'@'127.0.0.1';
GRANT ALL PRIVILEGES ON dbo.* TO 'solrenex'@'localhost';
DROP DATABASE IF EXISTS dbo;
CREATE DATABASE dbo CHARACTER SET utf8mb4;
SQL
mariadb --no-defaults --socket=$SOCK -uroot dbo <src/schema.sql
echo "setup: ready (database dbo on 127.0.0.1:3306, user solrenex)"
