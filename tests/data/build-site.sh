#!/bin/bash
# Builds the converter's test source from the SQL beside this script into OUTDIR:
#   OUTDIR/site.accdb  site.sql (version 6.0.2.20) plus each further SQL file named
#   OUTDIR/site.dbs    its schema file, which the converter backs up and replaces
# Usage: tests/data/build-site.sh OUTDIR [more.sql ...]
set -euo pipefail
src=$(cd "$(dirname "$0")" && pwd)
out=$1
shift
mkdir -p "$out"
rm -f "$out/site.accdb" "$out/site.dbs" "$out/site.dbs.bak"
(cd "$src" && cat site.sql "$@") | sqlite3 -bail "$out/site.accdb"
sqlite3 "$out/site.accdb" .schema | sqlite3 "$out/site.dbs"
echo "built $out/site.accdb"
