#!/usr/bin/env bash
# Starts the program with its stand-ins, for trying it on a PC without the decoder or the
# services: builds everything and the pty shim, starts the service stand-in (HTTP + SMTP on
# 127.0.0.1, see App.config), a socat pty pair whose one end is linked as /dev/ttyUSB0 with the
# decoder stand-in on the other end (passings are typed into the FIFO run/passings), then the
# program under Mono in run/ (its working directory: LapData.db, NoiseData.db, logo.png).
# $HOME/Desktop is made when missing: the driver list export writes there.
# The program's exit code is returned; the stand-ins are stopped when it ends.
set -u
cd "$(dirname "$0")/.."
top=$PWD
dotnet build src/Practice2.vbproj -v q -nologo >/dev/null &&
  dotnet build stubs/ServiceStandIn/ServiceStandIn.vbproj -v q -nologo >/dev/null &&
  dotnet build stubs/DecoderStandIn/DecoderStandIn.vbproj -v q -nologo >/dev/null &&
  gcc -shared -fPIC -O2 -o stubs/ptyshim.so stubs/ptyshim.c -ldl || exit 1
mkdir -p run "$HOME/Desktop" && cd run
[ -f messages.txt ] || cp "$top/stubs/messages.txt" .
pids=""
trap 'kill $pids 2>/dev/null' EXIT
mono "$top/stubs/ServiceStandIn/bin/Debug/net48/ServiceStandIn.exe" >service.log 2>&1 &
pids="$pids $!"
socat pty,raw,echo=0,link=/dev/ttyUSB0 pty,raw,echo=0,link="$top/run/decoder-pty" 2>socat.log &
pids="$pids $!"
for i in 1 2 3 4 5 6 7 8 9 10; do [ -e decoder-pty ] && break; sleep 0.5; done
rm -f passings && mkfifo passings
mono "$top/stubs/DecoderStandIn/bin/Debug/net48/DecoderStandIn.exe" --port decoder-pty <>passings >decoder.log 2>&1 &
pids="$pids $!"
LD_PRELOAD="$top/stubs/ptyshim.so" MONO_IOMAP=all mono "$top/src/bin/Debug/net48/Practice2.exe"
