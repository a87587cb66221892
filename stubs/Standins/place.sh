#!/bin/bash
# Puts the stand-in exe (built with `dotnet build -c Release` here) under each outside program's
# name where AP03 starts it.
# Usage: place.sh DRIVEROOT [APPDIR]
#   DRIVEROOT  the DriveRoot folder of AP03 (C:\CTK is DRIVEROOT/C/CTK)
#   APPDIR     the folder of AP03.exe (default: the folder above DRIVEROOT, as DriveRoot "drives"
#              lies beside AP03.exe); the programs the POS starts by bare name or from App.Path /
#              gBK35EXEPATH go there
set -e
[ -n "$1" ] || { echo "usage: $0 DRIVEROOT [APPDIR]" >&2; exit 2; }
EXE="$(cd "$(dirname "$0")" && pwd)/bin/Release/net48/Standins.exe"
[ -f "$EXE" ] || { echo "build first: dotnet build -c Release in $(dirname "$EXE")/../../.." >&2; exit 1; }
ROOT="$1"
APP="${2:-$(dirname "$ROOT")}"
put() { mkdir -p "$(dirname "$1")"; cp "$EXE" "$1"; }
put "$ROOT/C/CTK/CTK.exe"
# CTK logs its payments in the POS database named there
[ -f "$APP/AP03.exe.config" ] && cp "$APP/AP03.exe.config" "$ROOT/C/CTK/"
# the coupons that the coupon service sells (COUPSEND): code=name,face value
[ -f "$ROOT/C/CTK/CTK.coupons" ] || cp "$(dirname "$0")/CTK.coupons" "$ROOT/C/CTK/"
put "$ROOT/C/APICTK/APICTK.EXE"
put "$ROOT/D/UDongle2/ICERAPI.exe"
mkdir -p "$ROOT/D/UDongle2/ICERData" "$ROOT/C/BKClient"
put "$ROOT/C/GoBK/GoOrder.exe"
put "$ROOT/C/GoBK/ddpost.exe"
put "$ROOT/C/EDC/EDC.exe"
put "$ROOT/C/SVC/SVC.exe"
put "$ROOT/C/Scale/Scale.exe"
for n in BKICCard InvPost BKPrintInv APSendHQ BKPunch; do put "$APP/$n.exe"; done
# taskkill, which the POS runs by its bare name: run.sh and .ci/run put APPDIR on the PATH
put "$APP/taskkill" && chmod +x "$APP/taskkill"
