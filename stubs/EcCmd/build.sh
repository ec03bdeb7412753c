#!/bin/sh
# Builds the EcCmd.dll stand-in as libEcCmd.so into the folder given (default: this folder).
set -e
out=$(d="${1:-$(dirname "$0")}"; mkdir -p "$d" && cd "$d" && pwd)
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o "$out/libEcCmd.so" EcCmd.c
