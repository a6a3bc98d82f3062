#!/usr/bin/env bash
# Starts what the module needs and then the module: ./start.sh (queue screen) or ./start.sh proceso
# (Descuento ECOM). MariaDB runs on 127.0.0.1:3307 with its data in .data/mariadb (schema loaded
# the first time); the ECOM portal stand-in (stubs/EcomPortal) runs on 127.0.0.1:8089.
set -euo pipefail
cd "$(dirname "$0")"
faltan=()
command -v mono >/dev/null || faltan+=(mono-complete)
command -v mariadbd >/dev/null || faltan+=(mariadb-server)
command -v xvfb-run >/dev/null || faltan+=(xvfb xauth)
if [ ${#faltan[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${faltan[@]}" >/dev/null
fi
# The module is written for Argentina: amounts and dates in its culture.
export LANG=es_AR.UTF-8
dotnet build -nologo -v q src/modEcom.vbproj >/dev/null
dotnet build -nologo -v q stubs/EcomPortal/EcomPortal.vbproj >/dev/null
bash db/iniciar.sh .data/mariadb 3307
if ! curl -s -o /dev/null http://127.0.0.1:8089/control; then
  nohup mono stubs/EcomPortal/bin/Debug/net48/EcomPortal.exe --puerto 8089 --usuario OPERADOR --clave CLAVE --asociacion 92 >.data/portal.log 2>&1 &
  sleep 2
fi
echo "ECOM portal stand-in: URL http://127.0.0.1:8089  usuario OPERADOR  clave CLAVE  asociacion 92"
echo "(enter them in Configuración; its agents are in stubs/EcomPortal/agentes.txt)"
if [ -n "${DISPLAY:-}" ]; then
  exec mono src/bin/Debug/net48/modEcom.exe "$@"
else
  exec xvfb-run -a mono src/bin/Debug/net48/modEcom.exe "$@"
fi
