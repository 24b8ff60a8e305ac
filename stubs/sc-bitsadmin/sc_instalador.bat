#!/bin/sh
# Stand-in, off Windows, for sc_instalador.bat: "sc create" of the service exe beside this file, under the name "Http TpvPC Redsys".
# It acts on the registry folder of the ServiceController stand-in (TPVPC_SERVICIOS, default /tmp/tpvpc-servicios).
reg="${TPVPC_SERVICIOS:-/tmp/tpvpc-servicios}"
mkdir -p "$reg"
printf '%s\n' "$(cd "$(dirname "$0")" && pwd)/WinSvcWebApiTpvPCRedsys.exe" > "$reg/Http_TpvPC_Redsys.exe"
echo "[SC] CreateService SUCCESS"
