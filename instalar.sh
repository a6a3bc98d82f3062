#!/usr/bin/env bash
# Installs with apt-get what start.sh and test.sh need and the machine lacks: Mono, MariaDB, Xvfb.
set -euo pipefail
faltan=()
command -v mono >/dev/null || faltan+=(mono-complete)
command -v mariadbd >/dev/null || faltan+=(mariadb-server)
command -v xvfb-run >/dev/null || faltan+=(xvfb xauth)
if [ ${#faltan[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${faltan[@]}" >/dev/null
fi
