#!/usr/bin/env bash
# Builds the whole suite (libraries, Win32 stand-in, examples, tests) and runs each test
# assembly with xunit's console runner under Mono, in its own process on its own Xvfb display.
# Prints the totals as "N passed, N failed"; fails when a test fails or none ran.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs/bin:$PATH"
dotnet build BrareviaControls.sln -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0; failed=0; status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  out=$(timeout 900 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$dll" -noshadow -parallel none 2>&1) || status=1
  echo "$out"
  summary=$(grep -oE "Total: [0-9]+(, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+)?" <<<"$out" | tail -1)
  [ -n "$summary" ] || { status=1; echo "no summary for $dll"; continue; }
  read -r total errors fails skipped _ <<<"$(grep -oE "[0-9]+" <<<"$summary" | tr '\n' ' ') 0 0 0"
  passed=$((passed + total - errors - fails - skipped)); failed=$((failed + errors + fails))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ] || status=1
exit $status
