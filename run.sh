#!/usr/bin/env bash
# bash run.sh build   builds the widget, the stand-ins and the tests into bin/
# bash run.sh test    builds, then runs the tests (under Xvfb when DISPLAY is unset)
# bash run.sh start   builds, then starts the Beldadex Doctor stand-in, which starts the widget
set -e
cd "$(dirname "$0")"
root=$PWD
packages=${NUGET_PACKAGES:-$HOME/.nuget/packages}

build() {
    mkdir -p bin
    gcc -shared -fPIC -Wall -o bin/libuser32.so stubs/user32.c -lX11
    # A copy of the runtime named SelteDor, so that other processes see the widget by its name.
    cp "$(readlink -f "$(command -v mono)")" bin/SelteDor
    dotnet build src -o bin -nologo -v q
    dotnet build stubs/BeldadexDoctor -o bin -nologo -v q
    dotnet build tests -o bin/tests -nologo -v q
}

display() {
    if [ -z "$DISPLAY" ]; then
        n=90
        while [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
        export DISPLAY=:$n
        Xvfb "$DISPLAY" -screen 0 1280x800x24 -nolisten tcp >/dev/null 2>&1 &
        trap "kill $! 2>/dev/null" EXIT
        for _ in $(seq 50); do xdpyinfo >/dev/null 2>&1 && break; sleep 0.2; done
        echo "Xvfb on DISPLAY=$DISPLAY"
    fi
}

export MONO_IOMAP=all LD_LIBRARY_PATH="$root/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"

case "$1" in
build) build ;;
test)
    build
    display
    # The tests keep the registry and the desktop in a folder of their own.
    scratch=$(mktemp -d)
    mkdir -p "$scratch/Desktop"
    set +e
    HOME=$scratch MONO_REGISTRY_PATH=$scratch/registry mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
        bin/tests/HardwareMonitor.Tests.dll -noshadow -parallel none | tee "$scratch/out.txt"
    code=${PIPESTATUS[0]}
    sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$scratch/out.txt" |
        { read -r total errors failed skipped; echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, ${skipped:-0} skipped"; }
    rm -rf "$scratch"
    exit $code ;;
start)
    build
    display
    # As the host's installer would: the art and skins into the settings folder.
    settings="/usr/share/Beldadex Products/Beldadex Doctor"
    mkdir -p "$settings" && cp -r src/Resources "$settings/"
    # The desktop folder, which Windows always has, takes the debug log.
    mkdir -p "$HOME/Desktop"
    export CPUIDSDK_SENSORS=${CPUIDSDK_SENSORS:-$root/stubs/sensors.txt}
    cd bin && mono BeldadexDoctor.exe ;;
*) echo "usage: bash run.sh build|test|start" >&2; exit 2 ;;
esac
