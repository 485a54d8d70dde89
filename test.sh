#!/bin/bash
# Builds and runs every test; the tests start the site through start.sh on their own ports.
set -e
cd "$(dirname "$0")"
dotnet test tests/AppTests.vbproj
