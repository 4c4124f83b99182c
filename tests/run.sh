#!/bin/bash
# Builds every project and runs all tests under Mono (WinForms under Xvfb).
set -e
cd "$(dirname "$0")/.."
dotnet build AlviNia.slnx -c Release
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
# settings and the certificate store of the tests stay out of the user's own
export XDG_CONFIG_HOME="$(mktemp -d)"
for t in AlviNia.Tests VelbeRix.Tests; do
    xvfb-run -a mono "$runner" tests/$t/bin/Release/net48/$t.dll -noshadow
done
