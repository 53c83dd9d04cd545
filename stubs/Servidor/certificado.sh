#!/usr/bin/env bash
# Part of the central-server stand-in: makes a certificate for localhost, installs it for Mono's
# HttpListener on each port given (~/.config/.mono/httplistener/<port>.cer and .pvk) and makes
# Mono trust it (cert-sync --user). Usage: certificado.sh <port> [<port> ...]
set -e
carpeta="$HOME/.config/.mono/httplistener"
mkdir -p "$carpeta"
if [ ! -f "$carpeta/localhost.pem" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
        -addext "subjectAltName=DNS:localhost" -addext "basicConstraints=critical,CA:TRUE" \
        -keyout "$carpeta/localhost.key" -out "$carpeta/localhost.pem" 2>/dev/null
    cert-sync --quiet --user "$carpeta/localhost.pem"
fi
for puerto in "$@"; do
    openssl x509 -in "$carpeta/localhost.pem" -outform DER -out "$carpeta/$puerto.cer"
    openssl rsa -in "$carpeta/localhost.key" -outform PVK -pvk-none -out "$carpeta/$puerto.pvk" 2>/dev/null
done
