@echo off
rem Proxy por fichero de configuracion automatica para la cuenta: proxy_AUTOSCRIPT.bat "cuenta" "url"
bitsadmin /util /setieproxy "%~1" AUTOSCRIPT "%~2"
