#!/usr/bin/env bash
# The test command: installs what is missing, builds everything and runs all tests.
source "$(dirname "$0")/common.sh"
setup
display
mkdir -p "$RUN/test"
export MONO_REGISTRY_PATH=$RUN/test/registry XDG_DESKTOP_DIR=$RUN/test/Desktop XDG_DATA_HOME=$RUN/test/local
set +e
dotnet test "$ROOT/Project.slnx" --no-build -nologo 2>&1 | tee "$RUN/test/output.txt"
status=${PIPESTATUS[0]}
# One closing line for all test projects: "N passed, N failed".
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/\2 \1/p' "$RUN/test/output.txt" |
    awk '{p += $1; f += $2} END {printf "%d passed, %d failed\n", p, f}'
exit $status
