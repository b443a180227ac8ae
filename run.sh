#!/usr/bin/env bash
# bash run.sh test: installs what is missing, builds the program, the stand-ins of stubs/ and the
#                   tests, and runs the tests under Xvfb.
# bash run.sh start: starts the program on the X display in DISPLAY, with the stand-ins of stubs/.
set -e
cd "$(dirname "$0")"
case "$1" in
test)
    packages="mono-complete libgdiplus xvfb xauth xdotool x11-utils xfonts-base gcc libx11-dev libxcomposite-dev"
    dpkg -s $packages > /dev/null 2>&1 || { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages > /dev/null; }
    mkdir -p stubs/bin
    gcc -shared -fPIC -O2 -o stubs/bin/libuser32.so stubs/user32/user32.c -lX11 -lXcomposite -lgdiplus
    gcc -O2 -o stubs/bin/DOSBox.exe stubs/DOSBox/DOSBox.c -lX11
    dotnet build -c Release -v q src
    dotnet build -c Release -v q tests
    nuget=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
    xvfb-run -a -s "-screen 0 1280x1024x24" mono "$nuget/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
        tests/bin/Release/net48/PoPOverall.Tests.dll | tee /tmp/pop-overall-tests.log
    # The runner's summary "Total: N, Errors: N, Failed: N, Skipped: N" as one closing line.
    set -- $(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/pop-overall-tests.log) 0 1 0 0
    echo "$(($1 - $3 - $4)) passed, $(($2 + $3)) failed"
    [ "$(($2 + $3))" = 0 ]
    ;;
start)
    export PATH="$PWD/stubs/bin:$PATH" LD_LIBRARY_PATH="$PWD/stubs/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
    exec mono src/bin/Release/net48/PoPOverall.exe
    ;;
esac
