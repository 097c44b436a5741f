#!/usr/bin/env bash
# Builds the solution, then runs every test assembly with the xunit console runner under Mono
# inside Xvfb. The last line it prints is "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
# Plug-in deployment's test writes the machine part of Mono's registry: a folder of this run's own.
export MONO_REGISTRY_PATH=$(mktemp -d)
dotnet build elvobex.sln -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0
failed=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
    log=$(mktemp)
    # No application domain for the tests: Mono could hang unloading it after the last test (its
    # timer thread aborted in a sort). The runner is copied beside the tests, so that their folder
    # stays the base folder they find the program and Template.nf4 in.
    folder=$(dirname "$dll")
    cp "$(dirname "$runner")"/xunit.console.exe* "$(dirname "$runner")"/xunit.runner.*.dll "$folder/"
    # The program's evaluation tests run about 15 minutes, so an assembly is given 30.
    MONO_IOMAP=all timeout -k 10 1800 xvfb-run -a mono "$folder/xunit.console.exe" "$dll" -noshadow -appdomains denied >"$log" 2>&1 &
    # Under Mono a runner that ran the program can hang while the process ends (the program's
    # window thread is aborted in a message): once the summary is out, it gets 30 s to end.
    while kill -0 $! 2>/dev/null && ! grep -q 'Total: [0-9]' "$log"; do sleep 1; done
    for second in $(seq 30); do kill -0 $! 2>/dev/null && sleep 1; done
    # timeout leads a process group of its own. A hung Mono ignores SIGTERM, and a runner left
    # behind keeps the program's pipe: the next assembly's program would hand its start to it.
    pkill -KILL -g $! -f xunit.console
    wait $!
    out=$(cat "$log")
    echo "$out"
    summary=$(echo "$out" | grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' | tail -1)
    if [ -z "$summary" ]; then
        failed=$((failed + 1))
        continue
    fi
    read -r total errors fails skipped <<<"$(echo "$summary" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')"
    passed=$((passed + total - fails - skipped))
    failed=$((failed + fails + errors))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
