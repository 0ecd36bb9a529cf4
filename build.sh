#!/usr/bin/env bash
# Builds the program, the stand-ins in stubs/ and the tests (Release).
set -eu
cd "$(dirname "$0")"
for p in src stubs/SqlServer stubs/OrderApi tests; do
  dotnet build "$p" -c Release -nologo -v q -clp:ErrorsOnly
done
