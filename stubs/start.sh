#!/usr/bin/env bash
# Stand-in for the Windows logs folder: builds the program, writes the sample logs of stubs/samples
# into run/C:/Windows/System32/winevt/logs/ with stubs/evtx_writer.py, and starts the program from
# run/. There the entry named 'C:\Windows\System32\winevt\logs\' (one name: a link to that folder) is
# the folder string Form1 lists, and the reader turns each '\' into '/' to open a file.
set -e
cd "$(dirname "$0")/.."
dotnet build src/EventViewerPE.vbproj -nologo -v q
logs='run/C:/Windows/System32/winevt/logs'
mkdir -p "$logs"
for sample in stubs/samples/*.xml; do
  python3 stubs/evtx_writer.py "$sample" "$logs/$(basename "$sample" .xml).evtx"
done
ln -sfn 'C:/Windows/System32/winevt/logs' 'run/C:\Windows\System32\winevt\logs\'
cd run
exec mono ../src/bin/Debug/net48/EventViewerPE.exe
