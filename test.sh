#!/usr/bin/env bash
# Builds everything, starts PostgreSQL and the SQL Server stand-in with the sample company, runs
# every test under Xvfb with the Polish culture and ends with the line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build tests/JKXML2OPTPZ.Tests.vbproj -v q -nologo || exit 1
bash stubs/SqlServer/start.sh || exit 1
bash stubs/SqlServer/reset-db.sh || exit 1
export LANG=pl_PL.UTF-8 MONO_IOMAP=all
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
# A fresh home for the run: the program's settings (Mono's registry) start from their defaults.
rm -rf TestResults && mkdir -p TestResults/home
export HOME="$PWD/TestResults/home"
xvfb-run -a -s "-screen 0 1600x1000x24" mono "$runner" tests/bin/Debug/net48/JKXML2OPTPZ.Tests.dll -noshadow -parallel none "$@" 2>&1 | tee TestResults/last.log
summary=$(grep -aE "Total: [0-9]+" TestResults/last.log | tail -1)
count() { grep -oE "$1: [0-9]+" <<<"$summary" | grep -oE "[0-9]+" || echo 0; }
total=$(count Total); failed=$(( $(count Failed) + $(count Errors) )); skipped=$(count Skipped)
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$total" -gt 0 ] && [ "$failed" -eq 0 ]
