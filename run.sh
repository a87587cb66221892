#!/bin/bash
# Starts AP03: PostgreSQL up, the databases made if missing, the stand-ins in place, the build, then the
# program (under Xvfb only where there is no display).
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main start 2>/dev/null || true
# the free Ming face that stands for the forms' 新細明體 (fonts.conf)
dpkg -s fonts-arphic-uming >/dev/null 2>&1 || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq fonts-arphic-uming >/dev/null; }
bash db/setup.sh
dotnet build src/AP03.vbproj -nologo -v q
dotnet build stubs/Standins/Standins.vbproj -nologo -v q -c Release
bash stubs/Standins/place.sh src/bin/Debug/net48/drives
# the serial devices: pseudo-terminal pairs, the program's end first (point AP7\WS DrawerPort /
# CDPort and AP7\Weight WeightPort at /tmp/ap03-drawer0, /tmp/ap03-cd0, /tmp/ap03-scale0)
for d in drawer cd scale; do
    [ -e /tmp/ap03-${d}0 ] || socat pty,raw,echo=0,link=/tmp/ap03-${d}0 pty,raw,echo=0,link=/tmp/ap03-${d}1 &
done
mono src/bin/Debug/net48/drives/C/Scale/Scale.exe /tmp/ap03-scale1 &
# first start: the printers (AP7\KP in the VB registry, which Mono keeps under ~/.mono/registry, and
# BK3\KP CPrinter, the EasyCard settlement slip's); each prints to a file named after it in the print folder
lsReg="$HOME/.mono/registry/CurrentUser/software/vb and vba program settings"
if [ ! -e "$lsReg/bk3/kp/values.xml" ]; then
    mkdir -p "$lsReg/bk3/kp"
    echo '<values><value name="CPrinter" type="string">CHECK</value></values>' > "$lsReg/bk3/kp/values.xml"
fi
lsKP="$lsReg/ap7/kp"
if [ ! -e "$lsKP/values.xml" ]; then
    mkdir -p "$lsKP"
    { echo "<values>"
      for p in OrderPrinter:ORDER BillPrinter:BILL OK_Printer:KITCHEN OB_Printer:BAR LabelPrinter:LABEL \
               PackPrinter:PACK ToGoPrinter:TOGO CPrinter:CHECK; do
          echo "<value name=\"${p%%:*}\" type=\"string\">${p##*:}</value>"
      done
      echo "</values>"; } > "$lsKP/values.xml"
fi
export MONO_IOMAP=all
export FONTCONFIG_FILE="$PWD/fonts.conf"
# the program's folder holds the taskkill stand-in that the program runs by its bare name
export PATH="$PWD/src/bin/Debug/net48:$PATH"
if [ -z "$DISPLAY" ]; then
    exec xvfb-run -a mono src/bin/Debug/net48/AP03.exe
else
    exec mono src/bin/Debug/net48/AP03.exe
fi
