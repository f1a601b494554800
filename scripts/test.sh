#!/bin/bash
# Starts everything (scripts/start.sh), runs the tests against the site, then stops what it started.
cd "$(dirname "$0")/.."
scripts/start.sh || { scripts/stop.sh; exit 1; }
dotnet test tests/TreatmentBoard.Tests -nologo
rc=$?
scripts/stop.sh
exit $rc
