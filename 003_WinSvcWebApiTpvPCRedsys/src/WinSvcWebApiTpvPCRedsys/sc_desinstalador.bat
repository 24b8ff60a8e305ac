@echo off
rem Detiene y elimina el servicio de Windows.
sc stop "Http TpvPC Redsys"
sc delete "Http TpvPC Redsys"
