#!/bin/bash
# Installs what SK5022 needs on a Debian machine (Mono, Xvfb, PostgreSQL, a Japanese font),
# prepares the local database, builds, and then:
#   bash setup.sh test    runs the tests under Xvfb
#   bash setup.sh start   starts the program against the local database
set -euo pipefail
cd "$(dirname "$0")"
PKGS="mono-devel libgdiplus xvfb xauth postgresql fonts-ipafont-gothic poppler-utils"
if ! dpkg -s $PKGS >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $PKGS >/dev/null
fi
export MONO_IOMAP=all
case "${1:-}" in
test)
    bash stubs/pg-setup.sh --reset tests/data/sample.sql
    dotnet build tests/SK5022.Tests/SK5022.Tests.vbproj -v q -nologo
    cd tests/SK5022.Tests/bin/Debug
    xvfb-run -a -s "-screen 0 1280x1024x24" mono SK5022.Tests.exe "${@:2}"
    ;;
start)
    bash stubs/pg-setup.sh
    dotnet build src/SK5022.vbproj -v q -nologo
    cd src/bin/Debug
    if [ -n "${DISPLAY:-}" ]; then mono SK5022.exe; else xvfb-run -a -s "-screen 0 1280x1024x24" mono SK5022.exe; fi
    ;;
*)
    bash stubs/pg-setup.sh
    dotnet build tests/SK5022.Tests/SK5022.Tests.vbproj -v q -nologo
    ;;
esac
