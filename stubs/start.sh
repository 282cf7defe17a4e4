#!/usr/bin/env bash
# Starts Mass Ip Adder under Mono with the stand-ins of this folder: the registry store registry/
# (a fresh copy, unless MONO_REGISTRY_PATH names one already), the netsh stand-in first on PATH,
# and xvfb-run where there is no display.
set -e
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/../src/MassIpAdder.vbproj" -nologo -v q -clp:ErrorsOnly
dotnet build "$here/netsh/netsh.vbproj" -nologo -v q -clp:ErrorsOnly
if [ -z "${MONO_REGISTRY_PATH:-}" ]; then
	export MONO_REGISTRY_PATH="$(mktemp -d)/registry"
	cp -r "$here/registry" "$MONO_REGISTRY_PATH"
fi
export PATH="$here/netsh/bin/Debug/net48:$PATH"
run=(mono "$here/../src/bin/Debug/net48/MassIpAdder.exe")
[ -n "${DISPLAY:-}" ] || run=(xvfb-run -a "${run[@]}")
exec "${run[@]}"
