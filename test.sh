#!/usr/bin/env bash
# Builds the site, starts it with the sample data loaded anew (./start.sh --reset) and runs the tests against it.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
"$ROOT/start.sh" --reset
dotnet test "$ROOT/tests/ResultEntry.Tests/ResultEntry.Tests.vbproj" -nologo
