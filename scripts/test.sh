#!/usr/bin/env bash
# Installs what the machine lacks, builds everything and runs all tests.
set -e
cd "$(dirname "$0")/.."
source scripts/setup.sh
dotnet build DEM.slnx
dotnet test DEM.slnx --no-build
