/*
 * Keeps the TpvPcLatente library's lifecycle state and the configuration it was started with.
 * checkConfig validates five settings and copies changed values into static cache fields.
 * initialize_dll_tpvpc starts the library from that cache and stores its return code in _ini_dll,
 * and finalize_dll_tpvpc stops it and marks it as not started. checkDLLlatente reloads the
 * settings and restarts the library when it is in error or its configuration changed, holding
 * VentaController's mutex so it never overlaps a payment. The operation wrappers return _ini_dll
 * instead of calling the library unless it is 0.
 */
using System;
using System.Text;

using log4net;

namespace WinSvcWebApiTpvPCRedsys
{
    internal class DllTpvLatenteData
    {
        public string m_strComercio = string.Empty;
        public string m_strTerminal = string.Empty;
        public string m_strClave = string.Empty;
        public string m_strPuertoComunicaciones = string.Empty;
        public string m_strVersionProtocoloTpvPC = string.Empty;
    }

    internal static class WrapperDllTpvPcLatente
    {
        /// <summary>
        /// 0 means started correctly. -9999 means not started (the initial value, and the value
        /// after every finalize). -9996 is set by checkDLLlatente to force a restart after a
        /// configuration change, and -1000 marks an exception during init. Any other value is the
        /// library's init return code.
        /// </summary>
        private static int _ini_dll = -9999;

        public static int StateDLL { get { return _ini_dll;  } }

        /// <summary>
        /// The configuration the library was last started with. These fields are empty until the
        /// first checkConfig fills them, so that first call reports OkChanges. initialize_dll_tpvpc
        /// reads these fields, never the settings directly.
        /// </summary>
        public static string _Comercio = string.Empty;
        public static string _Terminal = string.Empty;
        public static string _Clave = string.Empty;
        public static string _PuertoCOM = string.Empty;
        public static string _VersionProt = string.Empty;

        /// <summary>
        /// Starts the library with explicit values. Unlike the parameterless overload it neither
        /// logs the call nor updates _ini_dll, so StateDLL does not reflect its outcome. An
        /// exception becomes -1000.
        /// </summary>
        public static int initialize_dll_tpvpc(ref string Comercio,
            ref string Terminal,
            ref string Clave,
            ref string PuertoComunicaciones,
            ref string VersionProtocoloTpvPC)
        {
            int iRetVal = -1;

            try
            {
                iRetVal = TpvPcLatente.fnDllIniTpvpcLatente(Comercio, Terminal, Clave, PuertoComunicaciones, VersionProtocoloTpvPC);
            }
            catch (Exception ex)
            {
                iRetVal = -1000;

                Program.log.Error(ex.ToString());
            }


            return iRetVal;
        }

        /// <summary>
        /// Starts the library with the cached configuration, masking the key in both log lines.
        /// </summary>
        public static int initialize_dll_tpvpc()
        {
            int iRetVal = -1;

            try
            {
                Program.log.Info("=>Llamada a 'fnDllIniTpvpcLatente'. " +
                                 "Comercio [" + _Comercio + "] " +
                                 "Terminal [" + _Terminal + "] " +
                                 "Clave [****] " +
                                 "PuertoCOM [" + _PuertoCOM + "] " +
                                 "Versión Prot. [" + _VersionProt + "].");

                iRetVal = TpvPcLatente.fnDllIniTpvpcLatente(_Comercio, _Terminal, _Clave, _PuertoCOM, _VersionProt);

                if (iRetVal != 0)
                {
                    Program.log.Warn($"'fnDllIniTpvpcLatente' retornó código de error [{iRetVal}].");
                }

                Program.log.Info("<=Fin Llamada a 'fnDllIniTpvpcLatente'. " +
                                 "Comercio [" + _Comercio + "] " +
                                 "Terminal [" + _Terminal + "] " +
                                 "Clave [****] " +
                                 "PuertoCOM [" + _PuertoCOM + "] " +
                                 "Versión Prot. [" + _VersionProt + "]. RC [" + iRetVal + "]");
            }
            catch (Exception ex)
            {
                iRetVal = -1000;

                Program.log.Error(ex.ToString());

                Program.log.Info("<=Fin Llamada a 'fnDllIniTpvpcLatente'. " +
                                 "Comercio [" + _Comercio + "] " +
                                 "Terminal [" + _Terminal + "] " +
                                 "Clave [****] " +
                                 "PuertoCOM [" + _PuertoCOM + "] " +
                                 "Versión Prot. [" + _VersionProt + "]. " + ex.ToString());
            }

            // Stored on every path, so an exception leaves _ini_dll at -1000 and the periodic
            // check will try again.
            _ini_dll = iRetVal;

            return iRetVal;
        }

        public static int finalize_dll_tpvpc()
        {
            int iRetVal = -1;

            try
            {
                Program.log.Info("=>Llamada a 'fnDllParaTpvpcLatente'.");

                iRetVal = TpvPcLatente.fnDllParaTpvpcLatente();

                if (iRetVal != 0)
                {
                    Program.log.Warn($"'fnDllParaTpvpcLatente' retornó código de error [{iRetVal}].");
                }

                Program.log.Info($"<=Fin de llamada a 'fnDllParaTpvpcLatente'. RC [{iRetVal}].");
            }
            catch (Exception ex) 
            {
                iRetVal = -1000;

                Program.log.Error("<=Excepción en Fin de llamada a 'fnDllParaTpvpcLatente'. " + ex.ToString());
            }

            // Reset to -9999 whatever fnDllParaTpvpcLatente returned, so even a failed stop counts
            // as not started and checkDLLlatente will not stop it again before initializing.
            _ini_dll = -9999;

            return iRetVal;
        }

        /// <summary>
        /// Takes a single object argument, as System.Threading.TimerCallback expects.
        /// </summary>
        public static void checkDLLlatente(Object dataInfo)
        {
            //Con una operación en curso la librería no se toca: se comprobará en la siguiente ejecución
            if (!VentaController.mut.WaitOne(0))
            {
                // WaitOne(0) does not wait, so a busy mutex skips this run entirely. Returning
                // before the try also skips the finally, so a mutex that was never acquired is
                // never released.
                return;
            }

            try
            {
                //Esta rutina se ejecuta periodicamente para verificar el estado en que se encuentra la librería TpvPcLatente.dll
                //Si la libería se encuentra inicializada correctamente, el estado da la variable _ini_dll es igual a 0.
                //En caso de que ocurra algún error durante las tareas de inicialización, _ini_dll recibe un valor negativo.
                //Cuando esto ocurre, esta rutina se encarga de inicializar nuevamente la librería

                Properties.Settings.Default.Reload();
                
                // The settings were reloaded just above, so edits to the configuration file since
                // the last run reach checkConfig.
                Program.log.Debug("Se procede a comprobar si la librería 'TpvPcLatente' se inicializó correctamente");

                //Cuando se producen cambios en la configuración se ajustan el estado para que al restaurarse
                //la librería use la nueva configuración
                if (checkConfig() == RCConfig.OkChanges && _ini_dll == 0)
                {
                    Program.log.Info("Se procede a reiniciar el contexto de la librería 'TpvPcLatente' por cambios en la configuración.");
                    // Only a running library (state 0) is marked -9996. A library already in error
                    // is restarted below anyway, and the changed values are already cached for
                    // that init.
                    _ini_dll = -9996;
                }

                // A KO configuration leaves _ini_dll as it was, so a running library keeps the
                // values it was started with.
                if (_ini_dll >= 0)
                {
                    Program.log.Debug("Librería ya inicializada con la última configuración.");
                }
                else
                {
                    // -9999 means nothing is running. Any other negative state means an init was
                    // attempted, so the library is stopped directly first. That direct call does
                    // not reset _ini_dll, but initialize_dll_tpvpc overwrites it right after.
                    if (_ini_dll != -9999)
                    {
                        int RC = TpvPcLatente.fnDllParaTpvpcLatente();
                        Program.log.Info("Librería finalizada [" + RC + "] por rutina de restauración.");
                    }

                    initialize_dll_tpvpc();
                }
            }
            catch (Exception ex)
            {
                Program.log.Error("Se ha producido una excepción efectuando el test de la librería 'TpvPcLatente'. " + ex.ToString());
            }
            finally
            {
                // Reached only on the path where WaitOne(0) succeeded.
                VentaController.mut.ReleaseMutex();
            }
        }

        /// <summary>
        /// Returns the current state instead of calling the library when _ini_dll is not 0, and
        /// sets iRCLib to that state. iRCLib is 0 only when the library was actually called, so
        /// callers can tell a library result from a refusal. Exceptions are logged and rethrown.
        /// </summary>
        public static int fnDllOperPinPad(string cImporte, 
                                          string cFactura, 
                                          ref string cTipoOper, 
                                          ref StringBuilder cXMLResp,
                                          int iTamMaxResp,
                                          ref int iRCLib)
        {
            int iRetVal = 0;

            try
            {
                if (_ini_dll != 0)
                { 
                    Program.log.Warn($"La librería 'TpvPcLatente' no está disponible por encontrarse en estado de error [{_ini_dll}]");
                    iRetVal = _ini_dll;
                    iRCLib = _ini_dll;
                }
                else { 
                    iRetVal = TpvPcLatente.fnDllOperPinPad(cImporte, cFactura, cTipoOper, cXMLResp, iTamMaxResp);

                    iRCLib = 0;
                }
            }
            catch (Exception ex)
            {
                Program.log.Error("Se ha producido una excepción efectuando la operación 'fnDllOperPinPad' con la librería 'TpvPcLatente'. " + ex.ToString());

                throw ex;
            }

            return iRetVal;
        }

        /// <summary>
        /// Same guard and iRCLib rule as fnDllOperPinPad. The first two library arguments are
        /// always passed as null.
        /// </summary>
        public static int fnDllOperConsulta(string cFactura,
                                            string cFechaIni,
                                            string cFechaFin,
                                            string cTipo,
                                            string cResultado,
                                            string cNumPagina,
                                            StringBuilder cXMLResp,
                                            int iTamMaxResp,
                                            ref int iRCLib)
        {
            int iRetVal = 0;

            try
            {
                if (_ini_dll != 0)
                {
                    Program.log.Warn($"La librería 'TpvPcLatente' no está disponible por encontrarse en estado de error [{_ini_dll}]");
                    iRetVal = _ini_dll;
                    iRCLib = _ini_dll;
                }
                else
                { 
                    iRetVal = TpvPcLatente.fnDllOperConsulta(null,
                                                             null,
                                                             cFactura,
                                                             cFechaIni,
                                                             cFechaFin,
                                                             cTipo,
                                                             cResultado,
                                                             cNumPagina,
                                                             cXMLResp, 
                                                             iTamMaxResp);

                    iRCLib = 0;
                }
            }
            catch (Exception ex)
            {
                Program.log.Error("Se ha producido una excepción efectuando la operación 'fnDllOperConsulta' con la librería 'TpvPcLatente'. " + ex.ToString());

                throw ex;
            }

            return iRetVal;
        }

        /// <summary>
        /// Only a running library (state 0) is moved to iError; when the library is already in
        /// error, the existing code is kept. For example, after setLibraryError(-5), a later
        /// setLibraryError(-7) leaves -5.
        /// </summary>
        public static void setLibraryError(int iError)
        {
            try
            {
                if (_ini_dll != 0)
                {
                    Program.log.Warn($"La librería 'TpvPcLatente' no está disponible por encontrarse en estado de error [{_ini_dll}]");
                }
                else
                {
                    Program.log.Warn($"Actualizado el estado de la librería 'TpvPcLatente' de [{_ini_dll}] a [{iError}]");
                    _ini_dll = iError;
                }
            }
            catch (Exception ex)
            {
                Program.log.Error("Se ha producido una excepción estableciendo el estado de error para la librería 'TpvPcLatente'. " + ex.ToString());

                throw ex;
            }
        }

        public static RCConfig checkConfig()
        {
            //Los datos de configuración se comprueban cada vez que se recibe operación, por rutinas con protocolo de restauración
            //y cada 30 segundos en ejecución de la rutina de comprobación del estado de la librería.
            //Cuando los valores de configuración difieren de donde fue leída por última vez la dll, es momento de cargarlos de nuevo

            RCConfig RetVal = RCConfig.KO;

            // Read through Properties.Settings.Default, which checkDLLlatente reloads before its
            // call. Per-request calls see whatever was last loaded.
            string cComercio  = Properties.Settings.Default.CodComercio,
                   cTerminal  = Properties.Settings.Default.Terminal,
                   cClave     = Properties.Settings.Default.ClaveFirma,
                   cPuertoCOM = Properties.Settings.Default.PuertoComunicaciones,
                   cVersionProt = Properties.Settings.Default.VersionProtocoloTpvPC;


            // Settings are checked in a fixed order, and the first empty one returns KO without
            // touching the cache. A partially bad configuration therefore never replaces the
            // values the library runs with.
            if (string.IsNullOrEmpty(cComercio))
            {
                Program.log.Warn("Error en configuración. El parámetro 'Comercio' presenta un valor nulo.");
                return RetVal;
            }

            if (string.IsNullOrEmpty(cTerminal))
            {
                Program.log.Warn("Error en configuración. El parámetro 'Terminal' presenta un valor nulo.");
                return RetVal;
            }

            if (string.IsNullOrEmpty(cClave))
            {
                Program.log.Warn("Error en configuración. El parámetro 'Clave' presenta un valor nulo.");
                return RetVal;
            }
            if (string.IsNullOrEmpty(cPuertoCOM))
            {
                Program.log.Warn("Error en configuración. El parámetro 'PuertoComunicaciones' presenta un valor nulo.");
                return RetVal;
            }

            if (string.IsNullOrEmpty(cVersionProt))
            {
                Program.log.Warn("Error en configuración. El parámetro 'VersionProtocoloTpvPC' presenta un valor nulo.");
                return RetVal;
            }

            //Se establece que no hubo cambios de configuración, se compararán los valores
            RetVal = RCConfig.OkNoChanges;

            //Comparar si los valores se han cambiado
            if (_Comercio != cComercio)
            {
                // Each changed value is logged and cached; several may change in one call, and all
                // are reported as a single OkChanges.
                Program.log.Info($"'Comercio' ha cambiado [{_Comercio}] => [{cComercio}]");
                _Comercio = cComercio;
                RetVal = RCConfig.OkChanges;
            }
            if (_Terminal != cTerminal)
            {
                Program.log.Info($"'Terminal' ha cambiado [{_Terminal}] => [{cTerminal}]");
                _Terminal = cTerminal;
                RetVal = RCConfig.OkChanges;
            }
            if (_Clave != cClave)
            {
                // The key is masked on both sides of the log line, so its value never reaches the
                // log.
                Program.log.Info("'Clave' ha cambiado [****] => [****]");
                _Clave = cClave;
                RetVal = RCConfig.OkChanges;
            }
            if (_PuertoCOM != cPuertoCOM)
            {
                Program.log.Info($"'PuertoComunicaciones' ha cambiado [{_PuertoCOM}] => [{cPuertoCOM}]");
                _PuertoCOM = cPuertoCOM;
                RetVal = RCConfig.OkChanges;
            }
            if (_VersionProt != cVersionProt)
            {
                Program.log.Info($"'VersionProtocoloTpvPC' ha cambiado [{_VersionProt}] => [{cVersionProt}]");
                _VersionProt = cVersionProt;
                RetVal = RCConfig.OkChanges;
            }

            // OkNoChanges when all five settings match the cache, OkChanges when any differed.
            return RetVal;
        }
    }
}
