#!/usr/bin/env bash
# Starts the window from the repository's root, which it lays out as the install folder that the
# window runs the generator from (Path_APP, "C:\weltatro_files\bin14\"): Mono needs both a file of
# that literal name and the path C:/weltatro_files/bin14/ in the working directory, each with
# its .config beside it, and MONO_PATH for the generator's libraries.
set -euo pipefail
cd "$(dirname "$0")"
generador="$PWD/IntegracionBelroRel/src/bin/Release/net48/ElectronicoXML.exe"
chmod +x "$generador"
export MONO_PATH="${generador%/*}"
mkdir -p C:/weltatro_files/bin14
for nombre in C:/weltatro_files/bin14/ElectronicoXML.EXE 'C:\weltatro_files\bin14\ElectronicoXML.EXE'; do
  ln -sf "$generador" "$nombre"
  ln -sf "$generador.config" "$nombre.config"
done
[ "${1:-}" = "--preparar" ] && exit 0
exec mono FacturacionElectronica/src/bin/Release/net48/FacturacionElectronica.exe
