#!/usr/bin/env bash
# Starts the program: a throw-away PostgreSQL with the schema, the drug database stand-in on
# 127.0.0.1:8081 (DrugDatabase.Service in src/Web.config), and the site on http://127.0.0.1:8080/
set -euo pipefail
cd "$(dirname "$0")"
for p in src/App.vbproj stubs/WebHost/WebHost.vbproj stubs/DrugDb/DrugDb.vbproj; do dotnet build -nologo -v q "$p"; done
db/start.sh
mono stubs/DrugDb/bin/DrugDb.exe 8081 &
drugdb=$!
trap 'kill $drugdb' EXIT
env MONO_IOMAP=all mono stubs/WebHost/bin/WebHost.exe src 8080
