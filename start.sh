#!/bin/sh
# Starts the tray client here: builds it, then runs it under Mono with the stand-ins of stubs/, on the
# display in DISPLAY or, without one, on a virtual display (Xvfb), with a tray host (trayer).
set -e
cd "$(dirname "$0")"
dotnet build src/WinFormsApp1.vbproj -nologo -v q
dotnet build stubs/telemetry -nologo -v q
dotnet build stubs/rasdial -nologo -v q
started=""
trap 'kill $started 2>/dev/null' EXIT

# The provider's "what is my IP" service (stubs/telemetry). Its setup needs root; the tray asks it
# at start-up, so the program starts once it serves (or has found one serving already).
mono stubs/telemetry/bin/Debug/net48/Telemetry.exe >/tmp/vpn-edge-telemetry.log 2>&1 &
telemetry=$!
started="$started $telemetry"
while kill -0 "$telemetry" 2>/dev/null && ! grep -q "serving" /tmp/vpn-edge-telemetry.log; do
    sleep 0.5
done
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x800x24 >/dev/null 2>&1 &
    started="$started $!"
    sleep 1
fi
trayer --edge bottom --align right --widthtype pixel --width 200 --heighttype pixel --height 32 >/dev/null 2>&1 &
started="$started $!"

# Windows always has the Run key that the first start writes autostart into; Mono's registry starts empty.
mkdir -p "$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/run"
# The default browser: the msedge.exe stand-in, which hands addresses on to $BROWSER or xdg-open.
choice="$HOME/.mono/registry/CurrentUser/software/microsoft/windows/shell/associations/urlassociations/https/userchoice"
mkdir -p "$choice"
printf '<values>\n<value name="ProgId"\ntype="string">MSEdgeHTM</value>\n</values>\n' > "$choice/values.xml"
state="$HOME/.local/state/vpn-edge"
mkdir -p "$state/eventlog" "$state/ras"
export PATH="$PWD/stubs/bin:$PATH" MONO_IOMAP=all MONO_EVENTLOG_TYPE="local:$state/eventlog" RAS_STANDIN_STATE="$state/ras"
cd src/bin/Debug/net48
mono WinFormsApp1.exe
# "Restart as administrator" starts a new instance of this build and ends this one: the helpers stay
# until the last instance has ended ([.] keeps grep from finding its own command line).
while grep -qs "$PWD/WinFormsApp1[.]exe" /proc/[0-9]*/cmdline; do
    sleep 1
done
