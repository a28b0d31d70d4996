#!/bin/sh
# Builds and starts Shadow Copy Explorer on the stand-in Windows machine (see README.md).
# STANDIN_MACHINE names the machine folder; unset, a fresh copy of stubs/machine is used.
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/src/ShadowCopyExplorer.vbproj" -nologo -v q >/dev/null || exit 1
if [ -z "$STANDIN_MACHINE" ]; then
    STANDIN_MACHINE=$(mktemp -d /tmp/standin-machine.XXXXXX)
    cp -r "$here/stubs/machine/." "$STANDIN_MACHINE"
fi
echo "Stand-in machine: $STANDIN_MACHINE"
# Mono looks for the code's C:\Windows\System32\RunDll32.exe at /Windows/System32/RunDll32.exe.
mkdir -p /Windows/System32 && ln -sf "$here/stubs/bin/RunDll32.exe" /Windows/System32/RunDll32.exe
export STANDIN_MACHINE MONO_REGISTRY_PATH="$STANDIN_MACHINE/registry" SystemDrive="$STANDIN_MACHINE/C" PATH="$here/stubs/bin:$PATH"
exec mono "$here/src/bin/Debug/net48/ShadowCopyExplorer.exe" "$@"
