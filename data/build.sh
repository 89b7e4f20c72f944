#!/bin/bash
# Builds the 6.3.9 database files from the SQL text beside this script into OUTDIR.
# Usage: data/build.sh OUTDIR
#   OUTDIR/empty.accdb  schema + static rows + saved queries (the converter's target template
#                       and the database the library works on)
#   OUTDIR/Default.accdb the same plus defaults.sql (a working database: the library's tests and
#                       the converter's default database)
#   OUTDIR/Languages.accdb, FlavorPackage.accdb, schema.dbs  the rest of the converter's version
#                       folder: string tables, static tables by flavor, the schema file
# Each file is a plain SQLite database (the DAO stand-in's format), whatever its name.
# Another file of the version folder is one more "build NAME sql-files..." line, e.g. a
# Default.accdb as the same SQL plus a file of default rows.
set -euo pipefail

if [ $# -ne 1 ]; then
    echo "usage: $0 OUTDIR" >&2
    exit 2
fi

src=$(cd "$(dirname "$0")" && pwd)
out=$1
mkdir -p "$out"

build() {
    local target="$out/$1"
    shift
    rm -f "$target"
    # -bail stops at the first error, so a broken SQL file fails the build.
    (cd "$src" && cat "$@") | sqlite3 -bail "$target"
    echo "built $target"
}

build empty.accdb schema.sql rows.sql queries.sql
build Default.accdb schema.sql rows.sql queries.sql defaults.sql
build Languages.accdb languages.sql
build FlavorPackage.accdb schema.sql rows.sql queries.sql flavor.sql
build schema.dbs schema.sql
