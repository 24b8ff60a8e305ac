@echo off
rem Cuenta con la que arranca el servicio: sc_config.bat "servicio" "usuario" "password"
sc config "%~1" obj= "%~2" password= "%~3"
