#!/usr/bin/env bash
# Builds DorviRio, starts the stand-in station on a free loopback port, points the station's entry of
# the program's System.xml at it and starts DorviRio. Without a DISPLAY it starts Xvfb on :99 with a
# window manager (screenshots: import -display :99 -window root shot.png).
set -e
cd "$(dirname "$0")"
dotnet build DorviRio.sln -nologo -v q
out=src/bin/Debug/net48
port=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
python3 - "$out/Files" "$port" <<'PY'
import os, sys, xml.etree.ElementTree as ET
folder, port = sys.argv[1], sys.argv[2]
os.makedirs(folder, exist_ok=True)
path = os.path.join(folder, "System.xml")
guid = "00000000-0000-0000-0000-000000000001"
root = ET.parse(path).getroot() if os.path.exists(path) else ET.Element("SYSTEMS")
entry = next((s for s in root.findall("SYSTEM") if s.findtext("GUID") == guid), None)
if entry is None:
    entry = ET.SubElement(root, "SYSTEM")
    for name, value in [("Display", "Charger 1"), ("GUID", guid), ("SIQSerial", "1001"), ("HostName", "localhost"),
                        ("IP", "127.0.0.1"), ("ListenPort", ""), ("SystemType", "Refrigerant Charger"), ("Generation", "1")]:
        ET.SubElement(entry, name).text = value
entry.find("ListenPort").text = port
ET.ElementTree(root).write(path)
PY
mono stubs/Station/bin/Debug/net48/Station.exe "$port" &
station=$!
trap 'kill $station $xvfb 2>/dev/null' EXIT
if [ -z "$DISPLAY" ]; then
  Xvfb :99 -screen 0 1600x1000x24 >/dev/null 2>&1 & xvfb=$!
  export DISPLAY=:99
  sleep 1
  matchbox-window-manager >/dev/null 2>&1 &
fi
MONO_IOMAP=all mono "$out/DorviRio.exe"
