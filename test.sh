#!/bin/bash
# Builds every project, then runs every test assembly under Mono inside Xvfb.
# Ends with one line: N passed, N failed
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build build.proj -nologo -v:q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; status=0
for dll in tests/*/bin/*/*Tests.dll; do
  [ -f "$dll" ] || continue
  xml="$(dirname "$dll")/results.xml"; rm -f "$xml"
  # libgdiplus lays text out with pango, which now and then corrupts its heap and aborts Mono
  # (a native crash, not a test result); such a run is bounded in time and tried once more.
  for try in 1 2; do
    rm -f "$xml"; log="$(dirname "$dll")/runner.log"
    timeout -k 10 300 xvfb-run -a mono "$runner" "$dll" -noshadow -parallel none -xml "$xml" 2>&1 | tee "$log"
    code=${PIPESTATUS[0]}
    grep -q "Native Crash Reporting" "$log" || break
  done
  [ "$code" -eq 0 ] || status=1
  if [ -f "$xml" ]; then
    p=$(grep -o ' passed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9); f=$(grep -o ' failed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
    passed=$((passed + p)); failed=$((failed + f))
  else
    failed=$((failed + 1))
  fi
done
echo "$passed passed, $failed failed"
[ $status -eq 0 ] && [ $failed -eq 0 ]
