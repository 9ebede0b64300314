#!/usr/bin/env bash
# Arranca EnvioUnico: compila si hace falta, arranca el PostgreSQL del sustituto con el esquema y
# la muestra, y ejecuta el programa en la pantalla actual desde la carpeta ejecucion/ (con c:/temp).
set -euo pipefail
RAIZ=$(cd "$(dirname "$0")" && pwd)
dotnet build "$RAIZ/src/EnvioUnico.vbproj" -c Release -v q -nologo >/dev/null
dotnet build "$RAIZ/stubs/ApiHorarios/ApiHorarios.vbproj" -c Release -v q -nologo >/dev/null
bash "$RAIZ/stubs/bd.sh" 55432 /tmp/enviounico-bd
# Sustituto de la API «Horarios» (ajuste UrlApiHorarios de src/app.config), mientras dure el programa.
mono "$RAIZ/stubs/ApiHorarios/bin/Release/net48/ApiHorarios.exe" http://127.0.0.1:55480/ \
  "Host=127.0.0.1;Port=55432;Username=postgres;Database=enviounico" &
API=$!
trap 'kill $API 2>/dev/null' EXIT
mkdir -p "$RAIZ/ejecucion/c:/temp"
cd "$RAIZ/ejecucion"
LANG=es_ES.UTF-8 MONO_IOMAP=all mono "$RAIZ/src/bin/Release/net48/EnvioUnico.exe"
