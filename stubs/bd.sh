#!/usr/bin/env bash
# STAND-IN (sustituto): arranca un PostgreSQL propio en 127.0.0.1 y carga el esquema y la muestra
# del sustituto del servicio web. Uso: stubs/bd.sh PUERTO CARPETA [sin-muestra]
set -euo pipefail
export LC_ALL=C
PUERTO=$1; DIR=$2
AQUI=$(cd "$(dirname "$0")" && pwd)
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
COMO=""; [ "$(id -u)" = 0 ] && COMO="runuser -u postgres --"
mkdir -p "$DIR"; [ -n "$COMO" ] && chown postgres "$DIR"
if [ ! -f "$DIR/datos/PG_VERSION" ]; then
  $COMO "$PGBIN/initdb" -D "$DIR/datos" --auth=trust -E UTF8 --locale=C -U postgres >/dev/null
fi
if ! $COMO "$PGBIN/pg_ctl" -D "$DIR/datos" status >/dev/null 2>&1; then
  $COMO "$PGBIN/pg_ctl" -D "$DIR/datos" -l "$DIR/postgres.log" -w \
    -o "-p $PUERTO -k $DIR -c listen_addresses=127.0.0.1" start >/dev/null
fi
PSQL="env PGOPTIONS=-cclient_min_messages=warning psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PUERTO -U postgres"
$PSQL -d postgres -c "DROP DATABASE IF EXISTS enviounico WITH (FORCE)" -c "CREATE DATABASE enviounico" >/dev/null
$PSQL -d enviounico -c "ALTER DATABASE enviounico SET search_path = sidecu1, horarios, libra, oracle, pg_catalog, public" \
  -c "ALTER DATABASE enviounico SET DateStyle = 'ISO, DMY'" >/dev/null
$PSQL -d enviounico -f "$AQUI/esquema.sql" >/dev/null
[ "${3:-}" = sin-muestra ] || $PSQL -d enviounico -f "$AQUI/muestra.sql" >/dev/null
