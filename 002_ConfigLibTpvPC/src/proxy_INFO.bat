@echo off
rem Proxy de la cuenta: proxy_INFO.bat "cuenta"
bitsadmin /util /getieproxy "%~1"
pause
