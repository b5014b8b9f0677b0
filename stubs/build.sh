#!/bin/sh
# Builds the SetupAPI and battery-driver stand-in (battery.c) as the two libraries the program loads.
cd "$(dirname "$0")" && for lib in setupapi kernel32; do gcc -shared -fPIC -O2 -Wall -o lib$lib.so battery.c || exit 1; done
