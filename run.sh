#!/bin/bash
# ./run.sh start   builds and starts the program, with the stand-ins of stubs/
# ./run.sh test    builds everything, starts what the tests need and runs the tests
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
case "$1" in
start)
    # Without a display the whole start runs under xvfb-run, which keeps one until the start ends.
    [ -n "$DISPLAY" ] || exec xvfb-run -a -s "-screen 0 1024x768x24" "$0" start
    dotnet build -nologo -v q src/AllergyMaster.vbproj
    dotnet build -nologo -v q stubs/licence-server/LicenceServer.vbproj
    stubs/postgres.sh
    # The licence server stand-in is left running for the next start.
    if ! (exec 3<>/dev/tcp/127.0.0.1/8089) 2>/dev/null; then
        setsid mono stubs/licence-server/bin/Debug/LicenceServer.exe 8089 >/dev/null 2>&1 < /dev/null &
        sleep 1
    fi
    mono src/bin/Debug/AllergyMaster.exe || true
    # After Application.Restart the program goes on in a new process: the start ends with it.
    while pgrep -f src/bin/Debug/AllergyMaster.exe >/dev/null; do sleep 1; done
    ;;
test)
    dotnet build -nologo -v q tests/AllergyMaster.Tests.vbproj
    stubs/postgres.sh reset
    # Xvfb takes a free display and writes its number once it is ready.
    ready=$(mktemp)
    Xvfb -displayfd 3 -screen 0 1024x768x24 -nolisten tcp 3>$ready >/dev/null 2>&1 &
    xvfb=$!
    trap 'kill $xvfb' EXIT
    until [ -s $ready ] || ! kill -0 $xvfb 2>/dev/null; do sleep 0.2; done
    display=:$(cat $ready)
    # The verdict comes from the runner's summary: after it, Mono's finalizers of the windows
    # left open may crash or hang the runner's exit, so it is ended once the summary is out.
    log=/tmp/allergymaster-tests.log
    DISPLAY=$display mono tests/bin/Debug/xunit.console.exe tests/bin/Debug/AllergyMaster.Tests.dll -noappdomain -parallel none > $log 2>&1 &
    runner=$!
    tail -f $log --pid=$runner &
    while kill -0 $runner 2>/dev/null && ! grep -q "Total: .*Time:" $log; do sleep 1; done
    sleep 2
    kill -9 $runner 2>/dev/null || true
    wait $runner 2>/dev/null || true
    summary=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' $log)
    [ -n "$summary" ] || { echo "tests: the runner gave no summary"; exit 1; }
    read total errors failed skipped <<< "$summary"
    echo "tests: $((total - errors - failed - skipped)) passed, $((errors + failed)) failed, $skipped skipped"
    [ $((errors + failed)) -eq 0 ]
    ;;
*)
    echo "usage: ./run.sh start|test"; exit 2
    ;;
esac
