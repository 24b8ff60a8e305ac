#!/bin/sh
# Stand-in, off Windows, for sc_desinstalador.bat: "sc stop" and "sc delete" of the service "Http TpvPC Redsys".
# It acts on the registry folder of the ServiceController stand-in (TPVPC_SERVICIOS, default /tmp/tpvpc-servicios).
reg="${TPVPC_SERVICIOS:-/tmp/tpvpc-servicios}"
svc="$reg/Http_TpvPC_Redsys"
[ -f "$svc.exe" ] || { echo "[SC] OpenService FAILED 1060"; exit 1; }
[ -f "$svc.lock" ] && kill -TERM "$(cat "$svc.lock")" 2>/dev/null
rm -f "$svc.exe" "$svc.user"
echo "[SC] DeleteService SUCCESS"
