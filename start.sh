#!/usr/bin/env bash
# Starts the program as a user runs it: builds it if needed, starts PostgreSQL and the SQL Server
# stand-in when they are not running, points the program's connection settings at the stand-in
# and runs the exe with mono on the user's display (under Xvfb when there is none).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/JKXML2OPTPZ.vbproj -v q -nologo
bash stubs/SqlServer/start.sh
# The program keeps its settings in the registry, which Mono stores in these files.
key="$HOME/.mono/registry/CurrentUser/software/jk_bibliotekax_4/jkxml2optpz"
mkdir -p "$key"
[ -f "$key/values.xml" ] || printf '<values>\n</values>\n' > "$key/values.xml"
set_default() {
  grep -q "name=\"$1\"" "$key/values.xml" || sed -i "s#</values>#<value name=\"$1\"\ntype=\"string\">$2</value>\n</values>#" "$key/values.xml"
}
set_default Serwer "127.0.0.1,${JK_SQLPORT:-14330}"
set_default Serwer_Baza CDN_Demo
set_default Serwer_Integrated_Security Nie
set_default Serwer_User sa
set_default Serwer_Haslo sa
export LANG=pl_PL.UTF-8 MONO_IOMAP=all
exe=src/bin/Debug/net48/JKXML2OPTPZ.exe
if [ -n "${DISPLAY:-}" ]; then exec mono "$exe" "$@"; else exec xvfb-run -a -s "-screen 0 1600x1000x24" mono "$exe" "$@"; fi
