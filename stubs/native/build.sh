#!/bin/sh
# Builds the stand-in for the maker's recorder-file access DLLs (recorderfile_common.c and one
# C file per API family) into the common output folder as librecorderfile.so.
set -e
cd "$(dirname "$0")"
OUT="${1:-../../bin}"
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -Wall -fvisibility=hidden -o "$OUT/librecorderfile.so" recorderfile_common.c dx.c dxadv.c
