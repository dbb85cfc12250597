#!/usr/bin/env bash
# Builds everything and runs every test under Mono, with the stand-ins.
set -eo pipefail
cd "$(dirname "$0")"
dotnet build App.slnx -v q -nologo -clp:ErrorsOnly
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')
export QUOTESERVER_DATA=$(mktemp -d)
status=0
bash stubs/run-with-stubs mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -parallel none | tee /tmp/xunit.$$.log || status=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/xunit.$$.log | { read -r total errors failed skipped; echo "$((total - failed - skipped)) passed, $failed failed, $skipped skipped"; }
exit $status
