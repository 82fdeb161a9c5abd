#!/usr/bin/env bash
# Builds and starts the site (start.sh), loads the test data and runs all tests.
set -e
cd "$(dirname "$0")"
./start.sh
mysql pos < tests/data.sql
dotnet test tests/Tests.vbproj
