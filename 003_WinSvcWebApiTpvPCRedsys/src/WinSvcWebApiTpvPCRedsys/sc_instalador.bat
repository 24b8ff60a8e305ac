@echo off
rem Crea el servicio de Windows del ejecutable que hay junto a este fichero.
sc create "Http TpvPC Redsys" binPath= "%~dp0WinSvcWebApiTpvPCRedsys.exe" start= auto DisplayName= "Http TpvPC Redsys"
sc description "Http TpvPC Redsys" "Servicio Http de pagos con datafono TpvPC Redsys"
