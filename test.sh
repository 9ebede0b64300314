#!/usr/bin/env bash
# Compila y pasa todas las pruebas: instala lo que falte, y las pruebas arrancan su propio
# PostgreSQL en 127.0.0.1 (stubs/bd.sh, puerto 55433), que se para al terminar.
set -euo pipefail
RAIZ=$(cd "$(dirname "$0")" && pwd)
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! ls /usr/share/postgresql/*/extension/orafce.control >/dev/null 2>&1; then
  [ -n "$(ls /var/lib/apt/lists 2>/dev/null | grep -v lock)" ] || apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb xauth postgresql-15-orafce
fi
dotnet build "$RAIZ/tests/EnvioUnico.Tests.vbproj" -c Release -v q -nologo
dotnet build "$RAIZ/stubs/ApiHorarios/ApiHorarios.vbproj" -c Release -v q -nologo
CONSOLA=$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
# El sustituto de la API «Horarios» de las pruebas (puerto 55481) lee la base de datos de las pruebas.
mono "$RAIZ/stubs/ApiHorarios/bin/Release/net48/ApiHorarios.exe" http://127.0.0.1:55481/ \
  "Host=127.0.0.1;Port=55433;Username=postgres;Database=enviounico" &
API=$!
trap 'kill $API; runuser -u postgres -- "$PGBIN/pg_ctl" -D /tmp/enviounico-pruebas-bd/datos stop -m fast >/dev/null 2>&1 || true' EXIT
cd "$RAIZ/tests/bin/Release/net48"
mkdir -p "c:/temp"
LANG=es_ES.UTF-8 MONO_IOMAP=all xvfb-run -a -s "-screen 0 1400x900x24" \
  mono "$CONSOLA" EnvioUnico.Tests.dll -noappdomain -parallel none "$@"
