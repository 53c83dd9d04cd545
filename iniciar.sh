#!/usr/bin/env bash
# Starts what the client needs: the central-server stand-in (store datos/servidor.db, seeded from
# stubs/Servidor/semilla.sql, on ports 8443-8446 of localhost), then the client under the current
# DISPLAY. Build first (dotnet build BioSign.sln).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
servidor=$PWD/stubs/Servidor/bin/Debug/net48
bash "$servidor/certificado.sh" 8443 8444 8445 8446
mkdir -p datos
mono "$servidor/Servidor.exe" datos/servidor.db stubs/Servidor/semilla.sql 8443 8444 8445 8446 > datos/servidor.log 2>&1 &
trap 'kill $!' EXIT
sleep 2
cd 003_MxClienteBioSign/src/bin/Debug/net48
# The runtime, copied under the client's name beside it, gives the process that name and folder.
cp -u "$(readlink -f "$(command -v mono)")" MxClienteBioSign
./MxClienteBioSign MxClienteBioSign.exe
