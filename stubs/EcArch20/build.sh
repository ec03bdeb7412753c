#!/bin/sh
# Builds the EcArch20.dll stand-in as libEcArch20.so into the folder given (default: this folder).
set -e
out=$(d="${1:-$(dirname "$0")}"; mkdir -p "$d" && cd "$d" && pwd)
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o "$out/libEcArch20.so" EcArch20.c
