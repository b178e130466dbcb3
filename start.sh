#!/usr/bin/env bash
# Starts the tester program under Mono, on the stand-in in stubs/ for the adapter and the
# thermometer: builds both, gives the device its readings and an EEPROM that holds this
# thermometer's markers (89 at 88, 90 at 89), and opens the window on $DISPLAY or under Xvfb.
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -o stubs/libCH341PT.DLL.so stubs/ch341pt.c -ldl
dotnet build 002_TEMPer3/src -v q -nologo
if [ ! -f stubs/eeprom.bin ]; then
  { head -c 88 /dev/zero | tr '\0' '\377'; printf 'YZ'; head -c 166 /dev/zero | tr '\0' '\377'; } > stubs/eeprom.bin
fi
export CH341_EEPROM=$PWD/stubs/eeprom.bin CH341_SHT_TEMP=${CH341_SHT_TEMP:-6500} CH341_SHT_HUM=${CH341_SHT_HUM:-1000}
export LD_LIBRARY_PATH=$PWD/stubs LD_PRELOAD=$PWD/stubs/libCH341PT.DLL.so
if [ -n "$DISPLAY" ]; then exec mono 002_TEMPer3/src/bin/Debug/net48/TEMPer3.exe; fi
exec xvfb-run -a mono 002_TEMPer3/src/bin/Debug/net48/TEMPer3.exe
