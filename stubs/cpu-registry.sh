#!/bin/sh
# Stand-in for what Windows keeps in HKLM\HARDWARE\DESCRIPTION\System\CentralProcessor\0:
# writes its value Identifier for this machine's CPU, worked out from /proc/cpuinfo, into
# Mono's file registry under $MONO_REGISTRY_PATH, where Module1.Main reads it.
set -e
: "${MONO_REGISTRY_PATH:?set MONO_REGISTRY_PATH to the registry folder}"
field() { sed -n "s/^$1[[:space:]]*: //p" /proc/cpuinfo | head -n 1; }
case "$(field vendor_id)" in
    GenuineIntel) arch=Intel64 ;;
    AuthenticAMD) arch=AMD64 ;;
    *) arch=$(uname -m) ;;
esac
key="$MONO_REGISTRY_PATH/LocalMachine/hardware/description/system/centralprocessor/0"
mkdir -p "$key"
echo "<values><value name=\"Identifier\" type=\"string\">$arch Family $(field 'cpu family') Model $(field model) Stepping $(field stepping)</value></values>" > "$key/values.xml"
