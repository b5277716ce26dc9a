#!/usr/bin/env bash
# Starts ExcelToStars under the display, from 002_ExcelToStars/src/bin/Debug/net48, with the
# template database where the form reads it, n:\appl\ExcelToStars\empty.mdb: under Mono with
# MONO_IOMAP=all the form's FileInfo finds that literal file name in the working directory, and its
# File.Copy reads n:/appl/ExcelToStars/empty.mdb there, so both are put in place.
set -e
cd "$(dirname "$0")/.."
source scripts/setup.sh
dotnet build -v q 002_ExcelToStars/src/ExcelToStars.vbproj >/dev/null
cd 002_ExcelToStars/src/bin/Debug/net48
mkdir -p n:/appl/ExcelToStars
cp empty.mdb n:/appl/ExcelToStars/empty.mdb
cp empty.mdb 'n:\appl\ExcelToStars\empty.mdb'
mono ExcelToStars.exe
