#!/usr/bin/env bash
# Starts craxUpdate as a new user would, under a display. On the first run (or with --fresh) it
# installs Craxtion 4.0 (the stand-in) with decomp.exe and craxUpdate into run/install, runs it
# once so that the registry holds its keys, and puts avail.bin (4.1) and craxupg41.rar, a zip
# under that name holding Craxtion 4.1, into run/server. The update server stand-in serves that
# folder on 127.0.0.1:$CRAX_PORT (8080) while craxUpdate runs; CRAX_SERVER=off leaves it stopped.
set -e
here=$(cd "$(dirname "$0")" && pwd)
run=$here/run
port=${CRAX_PORT:-8080}
if [ "$1" = --fresh ] || [ ! -d "$run/install" ]; then
  for p in src/craxUpdate stubs/UpdateServer/UpdateServer stubs/decomp/decomp stubs/Craxtion/Craxtion; do
    dotnet build -v q -nologo "$here/$p.vbproj" -o "$run/bin/$(basename $p)" >/dev/null
  done
  rm -rf "$run/install" "$run/server" "$run/package"
  mkdir -p "$run/install" "$run/server" "$run/package"
  cp "$run"/bin/{craxUpdate,decomp,Craxtion}/* "$run/install/"
  echo 4.0 > "$run/install/Craxtion.ver"
  cp "$run/bin/Craxtion/Craxtion.exe" "$run/package/"
  chmod +x "$run"/install/*.exe "$run/package/Craxtion.exe"
  echo 4.1 > "$run/package/Craxtion.ver"
  printf 4.1 > "$run/server/avail.bin"
  bsdtar --format zip -cf "$run/server/craxupg41.rar" -C "$run/package" .
  mono "$run/install/Craxtion.exe"
fi
if [ "${CRAX_SERVER:-on}" != off ]; then
  mono "$run/bin/UpdateServer/UpdateServer.exe" "$run/server" "$port" &
  server=$!
  trap 'kill $server' EXIT
  sleep 1
fi
cd "$run/install"
MONO_IOMAP=all http_proxy=http://127.0.0.1:$port mono craxUpdate.exe
