#!/usr/bin/env bash
# Starts what the module needs and then the module: ./start.sh (queue screen) or ./start.sh proceso
# (Descuento ECOM). MariaDB runs on 127.0.0.1:3307 with its data in .data/mariadb (schema loaded
# the first time); the ECOM portal stand-in (stubs/EcomPortal) runs on 127.0.0.1:8089.
set -euo pipefail
cd "$(dirname "$0")"
bash instalar.sh
# The module is written for Argentina: amounts and dates in its culture.
export LANG=es_AR.UTF-8
dotnet build -nologo -v q src/modEcom.vbproj >/dev/null
dotnet build -nologo -v q stubs/EcomPortal/EcomPortal.vbproj >/dev/null
bash db/iniciar.sh .data/mariadb 3307
if ! (exec 3<>/dev/tcp/127.0.0.1/8089) 2>/dev/null; then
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
