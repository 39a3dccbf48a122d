#!/usr/bin/env bash
# Builds every part and runs every test project under Mono and Xvfb; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
dotnet build Game.sln -nologo -v quiet || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0 failed=0 status=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  out=$(cd "$(dirname "$dll")" && MONO_IOMAP=all timeout 1200 xvfb-run -a -s "-screen 0 1024x768x24" mono "$runner" "$(basename "$dll")" -parallel none -noshadow 2>&1)
  rc=$?
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -n 1)
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  bad=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1 \2/' | awk '{print $1+$2}')
  skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  if [ -z "$line" ]; then bad=1 total=0 skipped=0; fi
  passed=$((passed + total - bad - skipped)) failed=$((failed + bad))
  [ $rc -eq 0 ] || status=1
done
echo "$passed passed, $failed failed"
[ $failed -eq 0 ] && exit $status || exit 1
