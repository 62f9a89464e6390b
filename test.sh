#!/usr/bin/env bash
# Sets up what the helpers need (Mono, Xvfb, CUPS with the cups-pdf printer PDF), builds
# Helpers.slnx and runs every test assembly under Mono and a virtual display.
set -eu
cd "$(dirname "$0")"
missing=""
for p in mono-complete xvfb xauth cups cups-bsd printer-driver-cups-pdf; do
    dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF

dotnet build Helpers.slnx -nologo -v q

runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
passed=0 failed=0
for dll in */tests/bin/Debug/net48/*.Tests.dll; do
    xvfb-run -a mono "$runner" "$dll" -noshadow -parallel none | tee /tmp/helpers-tests.out
    read -r total errors fails skips < <(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/helpers-tests.out | tail -n 1)
    passed=$((passed + total - errors - fails - skips))
    failed=$((failed + errors + fails))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
