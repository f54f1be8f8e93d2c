#!/bin/bash
# Starts a program of the output folder bin/ with the settings it needs under Mono:
#   bash start.sh AdvancedContent.exe [file | /FILE:file | /INFOS | /ABOUT]
#   bash start.sh ContentRenew.exe /RENEW
#   bash start.sh Example.exe file
# Programs with forms need an X display (xvfb-run -a bash start.sh ...).
cd "$(dirname "$0")"
export MONO_IOMAP=all
export SystemRoot="$PWD/bin/SystemRoot"
export PATH="$PWD/bin/opener:$PATH"
exec mono "bin/$1" "${@:2}"
