#!/bin/bash
# Builds every part in the build (TorneRa.slnx) and runs the tests under Mono and Xvfb.
# Installs what it needs from Debian's packages first (Mono and Xvfb); the dotnet SDK builds.
set -euo pipefail
cd "$(dirname "$0")/.."
need=""
command -v mono >/dev/null || need="$need mono-complete"
command -v xvfb-run >/dev/null || need="$need xvfb xauth"
if [ -n "$need" ]; then
    export DEBIAN_FRONTEND=noninteractive
    apt-get update -q && apt-get install -y -q $need
fi
dotnet build TorneRa.slnx -nologo -v q -clp:ErrorsOnly
# libgdiplus (when it deletes a font) and SQLite (when the finalizer thread finalizes a statement) now and then abort
# the process natively with a double free: such a run, ended by a signal rather than by the runner, is made once more.
# MONO_DEBUG=no-gdb-backtrace keeps Mono's crash reporter from summarizing the threads, which can hang the process;
# a run that hangs all the same (no line for 15 minutes, where a test takes under a minute) is ended and made once more.
# A slow machine's run goes on to its end.
salida=$(mktemp)
pidmono=$(mktemp)
for intento in 1 2; do
    rc=0
    MONO_DEBUG=no-gdb-backtrace MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" \
        sh -c 'echo $$ > "$0"; exec mono tests/bin/Debug/TorneRa.Tests.exe "$@"' "$pidmono" "$@" > "$salida" 2>&1 &
    pid=$!
    tail -n +1 -f --pid=$pid "$salida" &
    while kill -0 $pid 2>/dev/null; do
        sleep 15
        if [ $(( $(date +%s) - $(stat -c %Y "$salida") )) -ge 900 ]; then
            echo "tests/run.sh: no line for 15 minutes; the run is ended"
            kill -KILL "$(cat "$pidmono")" 2>/dev/null || true
        fi
    done
    wait $pid || rc=$?
    wait
    [ "$rc" -lt 128 ] && break
done
exit "$rc"
