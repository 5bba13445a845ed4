#!/bin/sh
# Builds every part and the stand-ins; "./build.sh test" also runs all tests.
set -e
cd "$(dirname "$0")"
make -s -C stubs/native
dotnet build AV6010.slnx -nologo -v q
if [ "$1" = test ]; then
    dotnet test AV6010.slnx --no-build -nologo
fi
