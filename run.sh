#!/usr/bin/env bash
# ./run.sh test   installs what a fresh Debian machine lacks, builds the program, the stand-ins
#                 and the tests, and runs the tests against the stand-in server.
# ./run.sh start  builds and starts TorrentWatcher in run/, its working folder, with the stand-ins.
set -eu
cd "$(dirname "$0")"
top=$PWD
port=${STUB_PORT:-8642}
if ! { command -v mono && command -v xvfb-run && command -v xauth && command -v openbox && command -v trayer; } >/dev/null ||
    [ ! -d /usr/lib/mono/4.5/Facades ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends \
        mono-devel libmono-system-windows-forms4.0-cil xvfb xauth openbox trayer
fi
dotnet build -v q -nologo src/TorrentWatcher.vbproj
dotnet build -v q -nologo stubs/StubServer.vbproj
# NuGet's restore must not go through the stand-in server, so the tests are built before it starts.
if [ "${1:-}" = test ]; then dotnet build -v q -nologo tests/TorrentWatcher.Tests.vbproj; fi
# The VLC stand-in, where Mono looks for C:\Program Files\VideoLAN\VLC\vlc.exe.
mkdir -p "/Program Files/VideoLAN/VLC"
install -m 755 stubs/vlc.exe "/Program Files/VideoLAN/VLC/vlc.exe"
mono stubs/bin/Debug/net48/StubServer.exe "$port" > /tmp/stubserver.log 2>&1 &
server=$!
trap 'kill $server 2>/dev/null' EXIT
for _ in $(seq 150); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done
export http_proxy=http://127.0.0.1:$port
# Without a display: Xvfb, with openbox to minimize and restore the window and trayer's tray.
gui() {
    if [ -n "${DISPLAY:-}" ]; then "$@"
    else xvfb-run -a -s "-screen 0 1024x768x24" sh -c 'openbox & trayer --edge top --align right --width 50 --height 24 --SetDockType true --SetPartialStrut false & sleep 1; exec "$@"' gui "$@"; fi
}
case "${1:-}" in
test)
    # The verdict comes from the results file: as the runner's process ends, Mono may still fail
    # in the finalizer of a tray icon that a worker thread's hidden Form1 left behind.
    rm -f /tmp/torrentwatcher-tests.xml
    gui mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe" \
        tests/bin/Debug/net48/TorrentWatcher.Tests.dll -noappdomain -xml /tmp/torrentwatcher-tests.xml || true
    counts=$(grep -o '<assembly [^>]*' /tmp/torrentwatcher-tests.xml | grep -o ' \(passed\|failed\|errors\)="[0-9]*"' | tr -dc '0-9 \n' | xargs)
    read -r passed failed errors <<<"$counts"
    echo "$passed passed, $((failed + errors)) failed"
    [ "$passed" -gt 0 ] && [ $((failed + errors)) -eq 0 ] ;;
start)
    mkdir -p run && cd run
    gui mono "$top/src/bin/Debug/net48/TorrentWatcher.exe" ;;
*)
    echo "usage: ./run.sh test|start" >&2; exit 2 ;;
esac
