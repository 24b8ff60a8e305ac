@echo off
rem Proxy manual para la cuenta: proxy_MANUAL_PROXY.bat "cuenta" "ip:puerto" "excepciones o NULL"
bitsadmin /util /setieproxy "%~1" MANUAL_PROXY "%~2" "%~3"
