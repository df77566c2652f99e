#!/usr/bin/env bash
# Starts the example with the given date (yyyyMMdd), after installing Mono and filling the
# PostgreSQL stand-in of the calendar database. Run as root: bash example/ejecutar.sh 20240315
set -euo pipefail
source "$(dirname "$0")/../.ci/servicios.sh"
instalar_paquetes >&2
preparar_bd >&2
dotnet build "$RAIZ/example/Ejemplo.vbproj" -v q -nologo >&2
exec mono "$RAIZ/example/bin/Debug/net48/Ejemplo.exe" "$@"
