#!/usr/bin/env bash
# Stand-in for the client installer: writes the registry values the tools read (Mono keeps
# HKLM in files under MONO_REGISTRY_PATH), lays a sample install folder, then starts a tool.
# Usage: bash stubs/start.sh [settings|minicopy]    EPAP_INSTALL_MEDIA=K makes a client-user install.
# settings also starts the SQL Server stand-in on 127.0.0.1 (EPAP_SQL_FILE picks its SQL file).
# minicopy also lays the MINICOPY.EXE and MiniCopyExecute.exe stand-ins and makes ~/Desktop.
# All of it lives in .run/ (not tracked); delete .run/ to start over from the samples.
set -eu
stubs=$(cd "$(dirname "$0")" && pwd)
root=$(dirname "$stubs")
run="$root/.run"
install="$run/install/"
export MONO_REGISTRY_PATH="$run/registry" MONO_IOMAP=all
# The network that the server search (検索) walks, for the WinNT directory stand-in.
export EPAP_WINNT_DIRECTORY="${EPAP_WINNT_DIRECTORY:-$stubs/network.txt}"

# reg_key KEYPATH NAME VALUE [NAME VALUE ...]: writes the key's string values in Mono's file
# registry (key folders are lower-cased), replacing what it held.
reg_key() {
  local dir="$MONO_REGISTRY_PATH/LocalMachine/$(echo "$1" | tr 'A-Z\\' 'a-z/')"
  shift
  mkdir -p "$dir"
  { echo '<values>'
    while [ $# -ge 2 ]; do echo "<value name=\"$1\" type=\"string\">$2</value>"; shift 2; done
    echo '</values>'; } > "$dir/values.xml"
}

mkdir -p "$install"
for f in ePAPRS.rdp ePapTSC.rdp; do [ -f "$install$f" ] || cp "$stubs/$f" "$install"; done
reg_key 'SOFTWARE\JalnorexSoftware\ePAPR\InstallInfo' InstallPosition "$install" InstallMedia "${EPAP_INSTALL_MEDIA:-}"

case "${1:-settings}" in
  settings)
    dotnet build "$root/001_ePAPRSConnectionSettingTool/src" -v q -nologo
    # The SQL Server stand-in (PAP05 on 127.0.0.1), unless it already runs.
    if ! { [ -f "$run/sqlserver.pid" ] && kill -0 "$(cat "$run/sqlserver.pid")" 2>/dev/null; }; then
      dotnet build "$stubs/SqlServerStandIn" -v q -nologo
      : > "$run/sqlserver.log"
      nohup mono "$stubs/SqlServerStandIn/bin/Debug/net48/SqlServerStandIn.exe" \
        "${EPAP_SQL_FILE:-$stubs/PAP05DB.sql}" >> "$run/sqlserver.log" 2>&1 &
      echo $! > "$run/sqlserver.pid"
      for _ in $(seq 50); do grep -q 'PAP05 on' "$run/sqlserver.log" && break; sleep 0.2; done
    fi
    exe="$root/001_ePAPRSConnectionSettingTool/src/bin/Debug/net48/ePAPRSConnectionSettingTool.exe" ;;
  minicopy)
    dotnet build "$root/002_MiniCopyControlTool/src" -v q -nologo
    dotnet build "$stubs/MiniCopyStandIn" -v q -nologo
    bin="$root/002_MiniCopyControlTool/src/bin/Debug/net48"
    exe="$bin/MiniCopyControlTool.exe"
    reg_key 'SOFTWARE\JalnorexSoftware\InstallInfo' InstallPosition "$install"
    mkdir -p "${install}ePAP/Tools/MiniCopy" "$HOME/Desktop"
    cp "$stubs/MiniCopyStandIn/bin/Debug/net48/MiniCopyStandIn.exe" "${install}ePAP/Tools/MiniCopy/MINICOPY.EXE"
    cp "$stubs/MiniCopyStandIn/bin/Debug/net48/MiniCopyStandIn.exe" "$bin/MiniCopyExecute.exe" ;;
  *) echo "usage: bash stubs/start.sh [settings|minicopy]" >&2; exit 2 ;;
esac
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a mono "$exe"; else exec mono "$exe"; fi
