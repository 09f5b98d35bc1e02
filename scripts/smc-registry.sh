#!/bin/bash
# Gives Mono's registry the processor identifier the System Management Console (002) reads at start
# (HKLM\Hardware\Description\System\CentralProcessor\0, value Identifier), as Windows has it. Does nothing when
# it is there already. Mono keeps HKLM under /etc/mono/registry/LocalMachine (needs root).
KEY=/etc/mono/registry/LocalMachine/hardware/description/system/centralprocessor/0
[ -f "$KEY/values.xml" ] && exit 0
case "$(uname -m)" in
  x86_64|amd64) ID="AMD64 Family 6" ;;
  i?86) ID="x86 Family 6" ;;
  *) ID="$(uname -m)" ;;
esac
mkdir -p "$KEY" && printf '<values>\n<value name="Identifier"\ntype="string">%s</value>\n</values>\n' "$ID" > "$KEY/values.xml"
