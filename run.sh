#!/usr/bin/env bash
# Starts the program: a throw-away PostgreSQL with the schema, and the site on http://127.0.0.1:8080/
set -euo pipefail
cd "$(dirname "$0")"
for p in src/App.vbproj stubs/WebHost/WebHost.vbproj; do dotnet build -nologo -v q "$p"; done
db/start.sh
exec env MONO_IOMAP=all mono stubs/WebHost/bin/WebHost.exe src 8080
