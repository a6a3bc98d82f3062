#!/usr/bin/env bash
# Builds the module and runs its tests: ./test.sh
# Installs what is missing (instalar.sh), starts a throwaway MariaDB on 127.0.0.1 (port 3308, or
# the next free one) with db/schema.sql, and runs the xunit tests under Xvfb. The tests start the
# ECOM portal stand-in themselves, on a free loopback port.
set -euo pipefail
cd "$(dirname "$0")"
bash instalar.sh
datos=$(mktemp -d)
trap 'kill $(cat "$datos/mysqld.pid" 2>/dev/null) 2>/dev/null || true; rm -rf "$datos"' EXIT
puerto=3308
while (exec 3<>"/dev/tcp/127.0.0.1/$puerto") 2>/dev/null; do puerto=$((puerto + 1)); done
bash db/iniciar.sh "$datos" "$puerto"
export MODECOM_TEST_DB="Server=127.0.0.1;Port=$puerto;Database=modecom;Uid=modecom;Pwd=modecom;CharSet=utf8mb4;SslMode=None"
xvfb-run -a dotnet test tests/modEcom.Tests.vbproj "$@"
