#!/usr/bin/env bash
# Installs what a new machine lacks, from Debian's packages, and builds every part.
set -e
cd "$(dirname "$0")"
packages="mono-complete xvfb xauth libarchive-tools gcc"
if ! dpkg -s $packages >/dev/null 2>&1; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q --no-install-recommends $packages
fi
mkdir -p 002_dalvariacom/stubs/lib
for dll in shell32 user32 ole32; do
  gcc -shared -fPIC -O2 -o 002_dalvariacom/stubs/lib/lib$dll.so 002_dalvariacom/stubs/shellstub.c
done
dotnet build all.slnx -nologo -v q
