#!/usr/bin/env bash
# Arranca EnvioUnico: compila si hace falta, arranca el PostgreSQL del sustituto con el esquema y
# la muestra, y ejecuta el programa en la pantalla actual desde la carpeta ejecucion/ (con c:/temp).
set -euo pipefail
RAIZ=$(cd "$(dirname "$0")" && pwd)
dotnet build "$RAIZ/src/EnvioUnico.vbproj" -c Release -v q -nologo >/dev/null
bash "$RAIZ/stubs/bd.sh" 55432 /tmp/enviounico-bd
mkdir -p "$RAIZ/ejecucion/c:/temp"
cd "$RAIZ/ejecucion"
LANG=es_ES.UTF-8 MONO_IOMAP=all exec mono "$RAIZ/src/bin/Release/net48/EnvioUnico.exe"
