#!/bin/bash
# Installs what is missing from Debian (fonts-dejavu-core for the PDF reports, poppler-utils for the
# tests that read them), builds the solution and runs the tests.
set -e
cd "$(dirname "$0")"
need=""
for p in mono-complete mono-fastcgi-server4 nginx-light sqlite3 fonts-dejavu-core poppler-utils; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build JobApplicationSystem.sln -nologo -v q
dotnet test JobApplicationSystem.sln --no-build -nologo -v q "$@"
