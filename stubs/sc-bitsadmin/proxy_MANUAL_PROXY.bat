#!/bin/sh
# Stand-in, off Windows, for proxy_MANUAL_PROXY.bat "account" "ip:port" "exceptions or NULL": bitsadmin /util /setieproxy of the account's proxy, kept in $reg/proxy/<account>.
# It acts on the registry folder of the ServiceController stand-in (TPVPC_SERVICIOS, default /tmp/tpvpc-servicios).
reg="${TPVPC_SERVICIOS:-/tmp/tpvpc-servicios}"
f="$reg/proxy/$(printf %s "$1" | tr A-Z a-z)"
mkdir -p "$reg/proxy"
echo "MANUAL_PROXY $2 $3" > "$f" && echo "Proxy de la cuenta $1: $(cat "$f")"
