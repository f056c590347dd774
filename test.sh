#!/usr/bin/env bash
# Builds every part, its tests and the stand-ins (Backend.slnx), then runs every test under Mono.
set -eu
cd "$(dirname "$0")"
dotnet build Backend.slnx -nologo -v q -clp:ErrorsOnly
export MONO_IOMAP=all
export MONO_REGISTRY_PATH="$(mktemp -d)"
packages="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')"
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
# Under a virtual display: the forms of the parts need one, also in-process.
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" $(ls */tests/bin/Debug/*.Tests.dll) -noshadow | tee /tmp/backend-tests.log
# The closing line in the plain form: N passed, N failed.
awk '/Total: +[0-9]+, Errors: +[0-9]+, Failed: +[0-9]+/ { gsub(/,/, ""); for (i = 1; i <= NF; i++) { if ($i == "Total:") t += $(i+1); if ($i == "Errors:") e += $(i+1); if ($i == "Failed:") f += $(i+1); if ($i == "Skipped:") s += $(i+1) } }
     END { if (t == 0) { print "no test ran"; exit 1 } printf "%d passed, %d failed, %d skipped\n", t - f - e - s, f + e, s; exit (f + e > 0) }' /tmp/backend-tests.log
