#!/usr/bin/env bash
# Builds the program, lays the sample data sets of stubs/data as File/<set>/ beside the exe (each
# .mdb an SQLite file for the DAO stand-in) and starts the program under Mono.
set -e
cd "$(dirname "$0")/.."
dotnet build src -c Release -v q -nologo
out=src/bin/Release/net48
for set in stubs/data/Set*/; do
  mkdir -p "$out/File/$(basename "$set")"
  for db in LpVal LpCri LpExp; do
    rm -f "$out/File/$(basename "$set")/$db.mdb"
    cat "stubs/data/schema/$db.sql" "$set$db.sql" | sqlite3 "$out/File/$(basename "$set")/$db.mdb"
  done
done
MONO_IOMAP=all exec mono "$out/LpCombineData2016.exe"
