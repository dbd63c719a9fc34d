#!/bin/sh
# Starts the AutoCAD stand-in with the plug-ins loaded, optionally on a drawing file; commands are
# typed on standard input. Build first with ./test.sh.
bin=$(cd "$(dirname "$0")" && pwd)/tests/bin/Debug/net48
exec env MONO_IOMAP=all mono "$bin/AcadHost.exe" "$bin/ValnoLin.dll" "$bin/ValnoLin.NetUpdate.dll" "$@"
