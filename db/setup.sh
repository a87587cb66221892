#!/bin/bash
# Creates the AP03 databases on the local PostgreSQL 15 cluster (Debian package postgresql-15).
# Run as root. Makes local connections trusted, creates the roles that the code's connection
# strings name, creates the databases FITSPOS, FITSCRM, BHQ and Switch when missing and loads
# db/<name>.sql into each database it created. Idempotent: existing databases are kept.
#   db/setup.sh            create what is missing
#   db/setup.sh --reset    drop and recreate the four databases
set -e
DIR="$(cd "$(dirname "$0")" && pwd)"
VER=15
CLUSTER=main
DBS="FITSPOS FITSCRM BHQ Switch"
ROLES="YOUR_USER IDSA POS fits"
RESET=0
[ "$1" = "--reset" ] && RESET=1

psql_pg() { runuser -u postgres -- psql -X -q -v ON_ERROR_STOP=1 "$@"; }

# the cluster must be running
if ! pg_lsclusters -h | awk -v v=$VER -v c=$CLUSTER '$1==v && $2==c {print $4}' | grep -q online; then
    pg_ctlcluster $VER $CLUSTER start
fi

# trust for local socket and loopback connections
HBA="$(runuser -u postgres -- psql -X -A -t -c 'SHOW hba_file')"
if ! grep -q '^# AP03 trust' "$HBA"; then
    sed -i -E 's/^(local|host)(\s+)/#AP03# \1\2/' "$HBA"
    cat >> "$HBA" <<'HBAEOF'
# AP03 trust: local test box, every local connection is trusted
local   all             all                                     trust
host    all             all             127.0.0.1/32            trust
host    all             all             ::1/128                 trust
local   replication     all                                     trust
host    replication     all             127.0.0.1/32            trust
host    replication     all             ::1/128                 trust
HBAEOF
    runuser -u postgres -- psql -X -q -c 'SELECT pg_reload_conf()' >/dev/null
    sleep 1
fi

# roles named in the connection strings
for r in $ROLES; do
    if [ -z "$(psql_pg -A -t -c "SELECT 1 FROM pg_roles WHERE rolname = '$r'")" ]; then
        psql_pg -c "CREATE ROLE \"$r\" LOGIN SUPERUSER"
    fi
done

for d in $DBS; do
    EXISTS="$(psql_pg -A -t -c "SELECT 1 FROM pg_database WHERE datname = '$d'")"
    if [ -n "$EXISTS" ] && [ $RESET = 1 ]; then
        psql_pg -c "DROP DATABASE \"$d\" WITH (FORCE)"
        EXISTS=""
    fi
    if [ -z "$EXISTS" ]; then
        psql_pg -c "CREATE DATABASE \"$d\" OWNER fits ENCODING 'UTF8' TEMPLATE template0"
        runuser -u postgres -- psql -X -q -v ON_ERROR_STOP=1 -1 -U fits -d "$d" -f - < "$DIR/$d.sql" >/dev/null
        echo "database $d created and loaded"
    else
        echo "database $d exists (use --reset to reload it)"
    fi
done

# check: a TCP connection with the code's roles works without a password
psql -X -q -h 127.0.0.1 -U fits -d FITSPOS -A -t -c 'SELECT 1' >/dev/null
echo "AP03 databases ready"
