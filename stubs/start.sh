#!/usr/bin/env bash
# Start script: puts the stand-ins where DrataRel looks for them (it builds nothing), then starts
# the program under Mono. Build first with the README's build/test command.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
app="$root/src/bin/Release/net48"
hosts="$root/stubs/Hosts/bin/Release/net48/Hosts.exe"
# Mono takes $HOME as the Documents folder.
docs="$HOME"
ahk="$docs/OJTools/DrataRel/DrataRel/Resources"
mkdir -p "$ahk" "$app/Resources"
cp "$hosts" "$ahk/AutoHotkey64.exe"
cp "$root/stubs/Hosts/Acc.ahk" "$root/stubs/Hosts/UIA.ahk" "$ahk/"
for name in qpdf syncSCnuipc syncSCnuipcF4 syncSCreferencia; do
  cp "$hosts" "$app/Resources/$name.exe"
done
export MONO_IOMAP=all
exec mono "$app/DrataRel.exe" "$@"
