#!/usr/bin/env bash
# Starts the setup wizard MidaTia.exe under Mono on this machine: a run folder (argument 1, default a
# new temp folder) holds the registry (MONO_REGISTRY_PATH) with the SMS client's log folder, and the
# WMI repository of the WMI stand-in (WMI_REPOSITORY) with this machine's Win32_OperatingSystem.
# The display server does not reset between clients: without -noreset the first form now and then finds no display.
set -eu
bin="$(cd "$(dirname "$0")/../src/bin/Debug" && pwd)"
run="${1:-$(mktemp -d)}"
mkdir -p "$run/ccm/logs" "$run/wmi/root/cimv2"
key="$run/registry/LocalMachine/software/microsoft/sms/client/configuration/client properties"
mkdir -p "$key"
[ -f "$key/values.xml" ] || printf '<values>\n<value name="Local SMS Path"\ntype="string">%s/ccm/</value>\n</values>\n' "$run" > "$key/values.xml"
os="$run/wmi/root/cimv2/Win32_OperatingSystem.txt"
[ -f "$os" ] || printf 'class Win32_OperatingSystem\n  Name : string key\n  Version : string\ninstance\n  Name = %s\n  Version = %s\n' \
    "$(. /etc/os-release && echo "$PRETTY_NAME")" "$(uname -r)" > "$os"
echo "log: $run/ccm/logs/MidaTia.log"
cd "$bin"
MONO_IOMAP=all MONO_REGISTRY_PATH="$run/registry" WMI_REPOSITORY="$run/wmi" xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono MidaTia.exe
