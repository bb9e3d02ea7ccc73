#!/usr/bin/env bash
# Builds the site, the web host, the drug database stand-in and the tests, starts a throw-away
# PostgreSQL, the drug database stand-in on 127.0.0.1:8081 (DrugDatabase.Service in src/Web.config) and the site on
# 127.0.0.1:8080, runs the NUnit tests under mono, and stops them.
set -euo pipefail
cd "$(dirname "$0")/.."
for p in src/App.vbproj stubs/WebHost/WebHost.vbproj stubs/DrugDb/DrugDb.vbproj tests/Tests.vbproj; do dotnet build -nologo -v q "$p"; done
db/start.sh
MONO_IOMAP=all mono stubs/WebHost/bin/WebHost.exe src 8080 > /tmp/cas-webhost.log 2>&1 &
host=$!
mono stubs/DrugDb/bin/DrugDb.exe 8081 > /tmp/cas-drugdb.log 2>&1 &
drugdb=$!
trap 'kill $host $drugdb; db/start.sh stop' EXIT
until curl -s -o /dev/null http://127.0.0.1:8080/SignIn.axd; do sleep 1; done
mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')nunit.consolerunner/3.16.3/tools/nunit3-console.exe" tests/bin/Tests.dll --noresult --work=/tmp
