#!/bin/bash
# Builds the add-in with its stand-ins, starts a private MariaDB for the ADODB stand-in, then
#   bash run.sh test             runs all tests under Xvfb and prints "N passed, N failed"
#   bash run.sh start [FILE...]  starts the stand-in SOLIDWORKS with the add-in and the documents
set -e
command=$1
files=()
for file in "${@:2}"; do files+=("$(realpath "$file")"); done
cd "$(dirname "$0")"
out=src/bin/Debug/net48
db=$PWD/src/bin/db
export ADODB_DATA_SOURCE=127.0.0.1,3307
case $command in
test) dotnet build tests/SwVBAddin1.Tests.vbproj ;;
start) dotnet build src/SwVBAddin1.vbproj ;;
*) echo "usage: bash run.sh test | start [FILE...]" >&2; exit 2 ;;
esac
bash stubs/ADODB/mariadb.sh start "$db" 3307
trap 'bash stubs/ADODB/mariadb.sh stop "$db"' EXIT
if [ "$command" = start ]; then
    display="xvfb-run -a"
    [ -n "$DISPLAY" ] && display=
    $display mono $out/SldWorks.exe $out/SwVBAddin1.dll "${files[@]}"
    exit
fi
runner=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe
results=tests/bin/results.xml
rm -f $results
rc=0
xvfb-run -a mono "$runner" tests/bin/Debug/net48/SwVBAddin1.Tests.dll -parallel none -noappdomain -xml $results || rc=$?
count() { grep -o "<assembly [^>]*" $results 2>/dev/null | grep -o " $1=\"[0-9]*\"" | grep -o "[0-9]*" || echo 0; }
echo "$(count passed) passed, $(count failed) failed"
exit $rc
