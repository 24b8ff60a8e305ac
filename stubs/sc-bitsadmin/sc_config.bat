#!/bin/sh
# Stand-in, off Windows, for sc_config.bat "service" "user" "password": "sc config" of the account the service runs as (the password is not kept).
# It acts on the registry folder of the ServiceController stand-in (TPVPC_SERVICIOS, default /tmp/tpvpc-servicios).
reg="${TPVPC_SERVICIOS:-/tmp/tpvpc-servicios}"
svc="$reg/$(printf %s "$1" | tr ' ' _)"
[ -f "$svc.exe" ] || { echo "[SC] OpenService FAILED 1060"; exit 1; }
printf '%s\n' "$2" > "$svc.user"
echo "[SC] ChangeServiceConfig SUCCESS"
