#!/usr/bin/env bash
# Gives this machine a PostgreSQL server for the Microsoft.Data.SqlClient stand-in
# (stubs/SqlClient), which hands SQL Server calls on to PostgreSQL through Npgsql.
#
# Idempotent: installs Debian's postgresql only when missing, creates a cluster only when there
# is none, makes it listen on 127.0.0.1 only, starts it only when it is down, and sets the
# postgres role's password to 'postgres' (what the stand-in uses for Integrated Security by
# default; see STRATAFRAME_PG_USER / STRATAFRAME_PG_PASSWORD). Must run as root.
set -euo pipefail

PG_PORT="${STRATAFRAME_PG_PORT:-5432}"

if ! command -v pg_ctlcluster >/dev/null 2>&1 || ! ls /usr/lib/postgresql/*/bin/postgres >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
fi

# The newest installed major version.
ver=$(ls /usr/lib/postgresql | sort -n | tail -1)

# The line of its "main" cluster (version, name, port, status, ...), and whether it runs.
cluster() { pg_lsclusters -h | awk -v v="$ver" '$1 == v && $2 == "main"'; }
online() { cluster | awk '$4 == "online"' | grep -q .; }

if ! cluster | grep -q .; then
  pg_createcluster "$ver" main --port="$PG_PORT" >/dev/null
fi

# Listen on loopback only (Debian's postgresql.conf reads conf.d/).
conf_dir="/etc/postgresql/$ver/main/conf.d"
mkdir -p "$conf_dir"
want="listen_addresses = '127.0.0.1'"
conf="$conf_dir/strataframe-listen.conf"
if [ "$(cat "$conf" 2>/dev/null)" != "$want" ]; then
  echo "$want" > "$conf"
  chown postgres:postgres "$conf"
  # Restart a running cluster so the setting takes effect.
  if online; then
    pg_ctlcluster "$ver" main restart
  fi
fi

if ! online; then
  pg_ctlcluster "$ver" main start || service postgresql start
fi

# Wait until the server accepts connections (at most about 30 s).
for _ in $(seq 1 30); do
  if su postgres -c "psql -qtAc 'SELECT 1'" >/dev/null 2>&1; then break; fi
  sleep 1
done

su postgres -c "psql -qc \"ALTER USER postgres WITH PASSWORD 'postgres'\"" >/dev/null
echo "PostgreSQL $ver running on 127.0.0.1:$(cluster | awk '{print $3}')"
