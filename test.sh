#!/bin/bash
# Installs what is missing from Debian, builds the solution and runs the tests.
set -e
cd "$(dirname "$0")"
need=""
for p in mono-complete mono-fastcgi-server4 nginx-light sqlite3; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build JobApplicationSystem.sln -nologo -v q
dotnet test JobApplicationSystem.sln --no-build -nologo -v q "$@"
