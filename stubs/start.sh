#!/usr/bin/env bash
# Starts one of the five programs the way a user runs it, on this machine:
#   bash stubs/start.sh 001      (001 to 005)
# It builds the program and the SQL Server stand-in, makes the demo databases from db/ in data/ when
# they are missing (company DEMO), starts the stand-in, runs the program under Mono and stops the
# stand-in when the window closes.
set -euo pipefail
part=${1:?usage: stubs/start.sh 001|002|003|004|005}
case "$part" in
  001) setup=TPPSETUP; prefix=TPP ;;
  002) setup=TPGSETUP; prefix=VALNOLIA ;;
  003) setup=TVRSETUP; prefix=TVR ;;
  004) setup=TSGSETUP; prefix=BRARIMEX ;;
  005) setup=TPVSETUP; prefix=TPV ;;
  *) echo "unknown program: $part" >&2; exit 2 ;;
esac
cd "$(dirname "$0")/.."
mkdir -p data
for project in stubs/SqlServer/SqlServer.vbproj "${part}_DataMigration/src/DataMigration.vbproj"; do
  dotnet build -v q -nologo "$project" > data/build.log || { cat data/build.log >&2; exit 1; }
done
if [ ! -f "data/$setup.db" ]; then
  sqlite3 "data/$setup.db" < db/setup.sql
  sqlite3 "data/$setup.db" "INSERT INTO tblCompany (CompanyID, CompanyCode, CompanyName) VALUES (1, 'DEMO', 'Demo Traders');"
fi
if [ ! -f "data/${prefix}DEMO.db" ]; then
  sqlite3 "data/${prefix}DEMO.db" < db/company.sql
  sqlite3 "data/${prefix}DEMO.db" "INSERT INTO tblCompanyMaster (CompanyId, CompanyCode, CompanyName, FyStartDate, FyEndDate, BatchCode, MMRP, Expiry) VALUES (1, 'DEMO', 'Demo Traders', '2026-04-01', '2027-03-31', 1, 0, 1);"
fi

: > data/sqlserver.log
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe >> data/sqlserver.log 2>&1 &
server=$!
trap 'kill $server 2>/dev/null' EXIT
until grep -q "stand-in on" data/sqlserver.log; do
  kill -0 $server 2>/dev/null || { cat data/sqlserver.log >&2; exit 1; }
  sleep 0.2
done
mono "${part}_DataMigration/src/bin/Debug/net48/DataMigration.exe"
