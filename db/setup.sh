#!/usr/bin/env bash
# Starts the local PostgreSQL server and makes the user and the two databases of the program:
# juodan (config.txt) and localhost (the ODBC source list2011), with their tables.
set -euo pipefail
cd "$(dirname "$0")"
service postgresql start
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'juodan'\"" | grep -q 1 ||
    su postgres -c "psql -c \"CREATE ROLE juodan LOGIN PASSWORD 'juodan'\""
for db in juodan localhost; do
    su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = '$db'\"" | grep -q 1 ||
        su postgres -c "createdb -O juodan $db"
done
PGPASSWORD=juodan psql -q -h localhost -U juodan -d juodan -f juodan.sql
PGPASSWORD=juodan psql -q -h localhost -U juodan -d localhost -f list2011.sql
