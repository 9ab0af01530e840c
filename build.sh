#!/bin/bash
# ./build.sh        build every project into 002_solteTec/site/bin
# ./build.sh test   build, start the site on a fresh database, run every test, stop
set -e
root=$(cd "$(dirname "$0")" && pwd)
cd "$root"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
flock /tmp/b2b-build.lock dotnet build b2b.slnx -c Release -nologo -v q
[ "$1" = test ] || exit 0
rm -f 002_solteTec/site/App_Data/b2b.db 002_solteTec/site/App_Data/AppSettings.config
./start.sh stop
trap './start.sh stop' EXIT
./start.sh
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
MONO_IOMAP=all mono "$runner" tests/bin/b2b.Tests.dll -parallel none -noshadow
