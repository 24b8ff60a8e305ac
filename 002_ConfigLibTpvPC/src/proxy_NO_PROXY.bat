@echo off
rem Sin proxy para la cuenta: proxy_NO_PROXY.bat "cuenta"
bitsadmin /util /setieproxy "%~1" NO_PROXY
