#!/usr/bin/env bash
# Builds everything, then runs each test class in its own test host under Xvfb: the modeler keeps one
# MainForm and one engine Core for a process, so each class starts from the modeler's start.
# xunit.runner.json keeps the tests in the process's own AppDomain, as the modeler runs: an unloaded test
# domain has Mono finalize the live forms' GDI+ objects in any order, which crashed a host as it ended.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Nimbus.sln "$@" || exit 1
log=$(mktemp); one=$(mktemp); failedclasses=0
for file in tests/*Tests.vb; do
  class=$(basename "$file" .vb)
  # Each class starts from the modeler's default settings, as on a new machine (My.Settings of the test host).
  export XDG_DATA_HOME; XDG_DATA_HOME=$(mktemp -d)
  if ! xvfb-run -a dotnet test tests/Nimbus.Tests.vbproj --no-build "$@" --blame-hang-timeout 2m \
       --filter "FullyQualifiedName~Nimbus.Tests.$class." > "$one" 2>&1; then
    failedclasses=1; echo "FAILED: $class"
  fi
  cat "$one"; cat "$one" >> "$log"; rm -rf "$XDG_DATA_HOME"
done
passed=$(grep -oE "Passed: +[0-9]+" "$log" | awk '{s += $2} END {print s + 0}')
failed=$(grep -oE "Failed: +[0-9]+" "$log" | awk '{s += $2} END {print s + 0}')
rm -f "$log" "$one"
echo "$passed passed, $failed failed"
[ "$failedclasses" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
