#!/usr/bin/env bash
# Starts RenmeVo or BrinoVex, as built by the README's build command, the way a workstation runs
# them: both programs in "run/C/Program Files (x86)/FenbeNex/Client Updater", the working folder
# run/C standing for the system drive (the programs' drive is "" on this host), the shared
# library stand-in in run/bin (..\bin of the working folder), the Windows path shim preloaded,
# the SQL Server stand-in on port 1433 when nothing answers there, and Xvfb on :77 when there is
# no display.  Usage: bash start.sh RenmeVo|BrinoVex [arguments]
set -e
top=$(cd "$(dirname "$0")" && pwd)
prog=$1; shift
run=$top/run
dir="$run/C/Program Files (x86)/FenbeNex/Client Updater"
mkdir -p "$dir" "$run/bin"
cp -u "$top"/RenmeVo/src/bin/Debug/net48/*.dll "$top"/RenmeVo/src/bin/Debug/net48/RenmeVo.exe "$top"/BrinoVex/src/bin/Debug/net48/BrinoVex.exe "$dir/"
cp -u "$top"/RenmeVo/src/bin/Debug/net48/RenmeVo.exe.config "$top"/BrinoVex/src/bin/Debug/net48/BrinoVex.exe.config "$dir/"
cp -u "$top"/stubs/Fenbenex.AllSystem/bin/Debug/net48/Fenbenex.AllSystem.v4.1.dll "$run/bin/"
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  mono "$top/stubs/SqlServer/bin/Debug/net48/SqlServer.exe" -data "$run/data" >"$run/SqlServer.log" 2>&1 &
  sleep 2
fi
cd "$run/C"
export MONO_EVENTLOG_TYPE="local:$run/eventlog"
export LD_PRELOAD="$top/stubs/winpaths/winpaths.so"
if [ -z "${DISPLAY:-}" ]; then
  # A display that outlives this program, for the other program it starts.
  export DISPLAY=:77
  [ -e /tmp/.X11-unix/X77 ] || { Xvfb :77 -screen 0 1024x768x24 >/dev/null 2>&1 & sleep 1; }
fi
exec mono "$dir/$prog.exe" "$@"
