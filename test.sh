#!/bin/bash
# Installs what a clean machine lacks, builds the site, the SQL Server stand-in and the tests, starts a copy of the
# site (own setting.ini, fresh stand-in data, its own ports) and runs the tests against it over HTTP.
set -e -o pipefail
cd "$(dirname "$0")"
need=""
for p in mono-complete mono-fastcgi-server4 nginx; do
    dpkg -s "$p" > /dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q --no-install-recommends $need
fi
dotnet build -nologo -v q src/ElreVo.vbproj
dotnet build -nologo -v q stubs/SqlServer/SqlServer.vbproj
dotnet build -nologo -v q tests/ElreVo.Tests/ElreVo.Tests.vbproj

site=run/test/site
rm -rf run/test
mkdir -p "$site"
cp -r src/. "$site/"
rm -rf "$site/obj" "$site/App_Data/BarkodKodAckAramaData.txt"
awk '/^\[/ { genel = ($0 == "[Genel]") } genel' src/setting.ini | sed 's/^Server=.*/Server=127.0.0.1,14339/' > "$site/setting.ini"
export SITE=$site RUN=run/test HTTP_PORT=8189 SQL_PORT=14339 FCGI_PORT=9189
trap './start.sh stop' EXIT
./start.sh
ELREVO_URL=http://127.0.0.1:8189/ dotnet test --no-build -nologo tests/ElreVo.Tests/ElreVo.Tests.vbproj | tee run/test/tests.log
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/tests: \2 passed, \1 failed/p' run/test/tests.log
