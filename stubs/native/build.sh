#!/bin/sh
# Builds the stand-in for the maker's recorder-file access DLLs (recorderfile_common.c and one
# C file per API family: every .c here but kernel32.c) into the common output folder as librecorderfile.so.
set -e
cd "$(dirname "$0")"
OUT="${1:-../../bin}"
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -Wall -fvisibility=hidden -o "$OUT/librecorderfile.so" $(ls *.c | grep -v kernel32.c)
# kernel32's ini-file calls
gcc -shared -fPIC -O2 -Wall -o "$OUT/libkernel32.so" kernel32.c
