#!/usr/bin/env bash
# bash run.sh test   installs what is missing, builds every part and runs all tests
# bash run.sh start  builds if needed and starts the program; "start ejemplo" with sample rows
set -euo pipefail
cd "$(dirname "$0")"

# Mono runs the net48 build; Xvfb gives Windows Forms a display where there is none.
for tool in mono:mono-complete xvfb-run:xvfb xauth:xauth; do
    if ! command -v "${tool%%:*}" >/dev/null; then
        apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${tool#*:}" >/dev/null
    fi
done
export LANG=es_PY.UTF-8 MONO_IOMAP=all

dotnet build ElnoTro.slnx -nologo -v quiet
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')

case "${1:-test}" in
test)
    xvfb-run -a mono "$packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" \
        tests/bin/Debug/net48/Tests.dll --noresult
    ;;
start)
    # The SQL Server stand-in on the port that ElnoTro/Total.xml names; its catalogs live
    # in datos/ and are made from BaseDatos/ on the first run. "start ejemplo" keeps them in
    # datos-ejemplo/ instead, made with the sample rows of BaseDatos/ejemplo/ as well.
    datos=datos esquema=BaseDatos
    if [ "${2:-}" = ejemplo ]; then
        datos=datos-ejemplo esquema=datos-ejemplo/BaseDatos
        mkdir -p $esquema
        for catalogo in CONTA49 TELVEZA; do
            cat BaseDatos/$catalogo.sql BaseDatos/ejemplo/$catalogo.sql > $esquema/$catalogo.sql
        done
    fi
    mkdir -p $datos
    dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 $datos $esquema &
    servidor=$!
    trap 'kill $servidor 2>/dev/null' EXIT
    until (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; do kill -0 $servidor; sleep 0.2; done
    programa=ElnoTro/bin/Debug/net48/ElnoTro.exe
    if [ -n "${DISPLAY:-}" ]; then mono "$programa"; else xvfb-run -a mono "$programa"; fi
    ;;
*)
    echo "usage: bash run.sh test|start" >&2; exit 2 ;;
esac
