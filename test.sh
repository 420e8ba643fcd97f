#!/usr/bin/env bash
# Builds everything on a fresh example site and database, starts it and runs every test under Mono.
set -euo pipefail
cd "$(dirname "$0")"
./start.sh stop 2>/dev/null || true
rm -rf .site
./build.sh
dotnet build -nologo -v q -c Release tests/DreamSlider.Tests.vbproj -o tests/bin
cp tests/App.config tests/bin/DreamSlider.Tests.dll.config
sed -i -e "s/@DB_PORT@/${DB_PORT:-3307}/" -e "s/@HTTP_PORT@/${HTTP_PORT:-8080}/" -e "s#@SITE@#$PWD/.site/www#" tests/bin/DreamSlider.Tests.dll.config
./start.sh
trap './start.sh stop' EXIT
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48)
MONO_IOMAP=all mono "$runner/xunit.console.exe" tests/bin/DreamSlider.Tests.dll -parallel none -noshadow "$@"
