Imports System.Configuration   ' para la lectura/grabación del config

Imports ConfigLibTpvPC.UsoGeneral
Imports System.Xml

Friend Class configDefs

    '----------------------------------------
    ' CONSTANTES PARA ESTA LIBRERIA
    '----------------------------------------

    'Las que declaren aquí se graban en el AppSettings del web.config, para disponibilidad de las DLL's geriátricas
    'Definición de parámetros y usos en el meta-API que se está 'inventando' [evitar usar el web.config]
    'A) Tendremos un listado de campos requeridos [IDX_REQ_APP_SETTINGS]
    'B) Cada campo está definido como {campo,valor_por_defecto}, ej: "TRAZAS_ACTIVAS" , "3"	-->  SE GRABA EN EL CONFIG AppSettings el valor PROPUESTO solo si el actual es vacío	 
    '	Las líneas cuyo campo NO vaya precedido, o de subclave "APP_SETTINGS" NO serán utilizadas
    ' 1) APP_SETTINGS_LIB: Son los registros que se van a salvar en la seccion AppSettings del web.config, ej: SEGUNDOS_EN_IDLE = 30  -> Aplicación/AppSetting/Key = 'SEGUNDOS_EN_IDLE' 
    '		Se accede a través de   SisConfigWebConfig.SetGetPM al ser un miembro del appSettings
    ' (cualquier otra forma de acceso requerirá las funciones específicas	
    Public Enum IDX_REQ_APP_SETTINGS
        LIBRERIA_ALERTA_RUTA_INSTALACION = 0    'Ruta donde debería estar el EXE,INI, y DLL's de LIBXXX
        LIBRERIA_ALERTA_NOMBRE_FICHERO_EXE
        LIBRERIA_ALERTA_NOMBRE_FICHERO_CONFIGURACION
        LIBRERIA_ALERTA_NOMBRE_FICHERO_LOG
        LIBRERIA_ALERTA_NOMBRE_FICHERO_INSTALADOR_SERVICIO
        LIBRERIA_ALERTA_NOMBRE_FICHERO_DESINSTALADOR_SERVICIO
        LIBRERIA_ALERTA_NOMBRE_SERVICIO_WINDOWS
        LIBRERIA_REDSYS_NOMBRE_FICHERO_DLL_LATENTE

        SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO
        SEGUNDOS_TIEMPO_MAXIMO_ESPERA_RESPUESTA_TEST_URL_REDSYS
        FUNCION_TEST_WS
        DATAFONO_USB_VID    'Parámetros necesarios para localizar el datafono por el nodo USB
        DATAFONO_USB_PID
        TRAZAS_ACTIVAS

        URL_CHEQUEAR_REDSYS
        CREDENCIALES_SRV_USUARIO
        CREDENCIALES_SRV_PASSWORD

        PROXY_MANUAL_IP
        PROXY_MANUAL_PORT
        PROXY_MANUAL_EXCEPCIONES

        PROXY_AUTOSCRIPT_URL_FICHERO

    End Enum
    Friend Const SECCION_PARAMETROS_LIB As String = "configuration/applicationSettings/WinSvcWebApiTpvPCRedsys.Properties.Settings"

    ''' <summary>
    ''' Entries are positional: entry N is the default for the IDX_REQ_APP_SETTINGS member whose
    ''' value is N. Adding, removing or reordering a member without the matching change here shifts
    ''' every later default.
    ''' </summary>
    Friend Shared IDX_REQ_PARAMETROS_GENERAL_VALOR_CONFIG_PROPUESTO() As String =
        {
                 UG.GetAppPath() & "\..\",                       'LIBRERIA_ALERTA_RUTA_INSTALACION
                 "WinSvcWebApiTpvPCRedsys.exe",                  'LIBRERIA_ALERTA_NOMBRE_FICHERO_EXE
                 "WinSvcWebApiTpvPCRedsys.exe.config",           'LIBRERIA_ALERTA_NOMBRE_FICHERO_CONFIGURACION
                 "log\WinSvcWebApiTpvPCRedsys.log",              'LIBRERIA_ALERTA_NOMBRE_FICHERO_LOG
                 "sc_instalador.bat",                       'LIBRERIA_ALERTA_NOMBRE_FICHERO_INSTALADOR_SERVICIO
                 "sc_desinstalador.bat",                    'LIBRERIA_ALERTA_NOMBRE_FICHERO_DESINSTALADOR_SERVICIO
                 "Http TpvPC Redsys",                      'LIBRERIA_ALERTA_NOMBRE_SERVICIO_WINDOWS
                 "dllTpvpcLatente.dll",                     'LIBRERIA_REDSYS_NOMBRE_FICHERO_DLL_LATENTE
                 "50",                     'SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO
                 "10",                    'SEGUNDOS_TIEMPO_MAXIMO_ESPERA_RESPUESTA_TEST_URL_REDSYS
                 "TestCnxRedSys",                       'FUNCION_TEST_WS
                 "VID_11CA",         'DATAFONO_USB_VID
                 "PID_0300",         'DATAFONO_USB_PID
                 "0",     'TRAZAS_ACTIVAS
                 "https://tpvpc-i.redsys.es:27443/TPV_PC/services/SerClsWSImplantado/wsdl/SerClsWSImplantado.wsdl",     'URL_CHEQUEAR_REDSYS
                 "",   'CREDENCIALES_SRV_USUARIO
                 "",   'CREDENCIALES_SRV_PASSWORD
                 "",   'PROXY_MANUAL_IP
                 "",   'PROXY_MANUAL_PORT
                 "",   'PROXY_MANUAL_EXCEPCIONES
                 ""   'PROXY_AUTOSCRIPT_URL_FICHERO
            }

    ''' <summary>
    ''' The enum member name is the appSettings key and the array entry its proposed default. Any
    ''' exception leaves the result empty, so an index with no array entry returns "" (or "0" when a
    ''' number is required).
    ''' </summary>
    Public Shared Function GetPM(wfPM_O_CampoIdx As Integer, Optional bfMustBeNumeric As Boolean = False) As String
        ' --------------------------------------------------------------
        ' '<AUDIT-FUNC>L
        ' '<AUDIT-FUNC-DES>Devuelve valor por defecto o el que haya en el Config de la libreria SISLAREDSYSLIB
        ' '<AUDIT-FUNC>
        Dim resultado As String = ""
        Dim strlValDefaulLib As String = ""

        Try
            ' Renaming an enum member changes the key read from the config file.
            Dim strlPmId As String = CType(wfPM_O_CampoIdx, IDX_REQ_APP_SETTINGS).ToString
            strlValDefaulLib = IDX_REQ_PARAMETROS_GENERAL_VALOR_CONFIG_PROPUESTO(wfPM_O_CampoIdx)

            resultado = SistemaConfiguracion.SisConfigWebConfig.SetGetPM(strlPmId, strlValDefaulLib, "appSettings", bfMustBeNumeric)

        Catch ex As Exception
            'No hay sistema para reportar error
        End Try
        'Caso especial: Debe ser numérico
        If bfMustBeNumeric = True Then
            ' Blank or non-numeric values, e.g. "" or "abc", become "0", so callers can convert
            ' without checking.
            If Trim(resultado) = "" OrElse IsNumeric(resultado) = False Then
                resultado = "0"
            End If
        End If
        Return resultado
    End Function

    Private Shared Function GetLib_FileFullName(strfFile As String) As String

        ' Static: read on the first call only, so a later change of
        ' LIBRERIA_ALERTA_RUTA_INSTALACION is not seen until the process restarts.
        Static strPath As String = GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_RUTA_INSTALACION)

        ' If strfFile is itself a rooted path, Path.Combine returns it unchanged and the install
        ' folder is ignored.
        Return System.IO.Path.Combine(strPath, strfFile)
    End Function

    Private Shared Function GetLibFileConfigFullName() As String
        Return GetLib_FileFullName(GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_FICHERO_CONFIGURACION))
    End Function

    Friend Shared Function GetLibFileLogFullName() As String
        Return GetLib_FileFullName(GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_FICHERO_LOG))
    End Function

    Friend Shared Function GetLibFileDesinstaladorFullName() As String
        Return GetLib_FileFullName(GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_FICHERO_DESINSTALADOR_SERVICIO))
    End Function

    Friend Shared Function GetLibFileInstaladorFullName() As String
        Return GetLib_FileFullName(GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_FICHERO_INSTALADOR_SERVICIO))
    End Function

    Friend Shared Function GetLibFileExeFullName() As String
        Return GetLib_FileFullName(GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_FICHERO_EXE))
    End Function
    Friend Shared Function GetLibFileDllLatenteFullName() As String
        Return GetLib_FileFullName(GetPM(IDX_REQ_APP_SETTINGS.LIBRERIA_REDSYS_NOMBRE_FICHERO_DLL_LATENTE))
    End Function
    ''' <summary>
    ''' Changes only a setting that already exists with a value element; otherwise the file is left
    ''' as it was and no error is raised.
    ''' </summary>
    Friend Shared Sub SaveLibPM(strfNombre As String, strfValor As String)
        Try
            Dim strFic As String = GetLibFileConfigFullName()

            Dim Doc As New XmlDocument
            Doc.Load(strFic)

            ' This path repeats SECCION_PARAMETROS_LIB, so both must change together. Only the
            ' first value element is updated.
            Dim Nodo As XmlNode = Doc.SelectSingleNode("configuration/applicationSettings/WinSvcWebApiTpvPCRedsys.Properties.Settings/setting[@name='" & strfNombre & "']")
            'OJO: el prefijo 'configuration/applicationSettings/  parece que no hace falta.Y así:Doc.SelectSingleNode(".../setting[@name='" + strParamName + "']");
            If Nodo Is Nothing = False AndAlso Nodo.ChildNodes.Count <> 0 Then
                Dim NodoValue As XmlNodeList = Nodo.SelectNodes("value")
                If IsNothing(NodoValue) = False And NodoValue.Count >= 1 Then
                    NodoValue(0).InnerText = strfValor
                    Doc.Save(strFic)
                End If
            End If
            Doc = Nothing
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Maps each setting name under SECCION_PARAMETROS_LIB to its value text, with "" when it has
    ''' no value. A missing section gives an empty table, never Nothing. On error it shows a message
    ''' and returns the entries read so far.
    ''' </summary>
    Friend Shared Function GetLibConfigParams() As Collections.Hashtable
        'Este método se debe de poder aplicar cuando tenemos más valores que uno
        'Que por poco get one es perfectamente aplicable a cualquier caso
        'Lee y expande el contenido de un tag CONFIG en el fichero WinSvcWebApiTpvPCRedsys.Exe.Config (dentro de la sección 'SECCION_PARAMETROS_LIB')

        'Trabajamos directamente con la HasTable, el usuario del método puede hacer con ella lo que crea conveniente luego
        Dim hstConfigParamsLoaded As New Collections.Hashtable
        Try
            Dim strFic As String = GetLibFileConfigFullName()

            Dim Doc As New XmlDocument
            Doc.Load(strFic)

            Dim Nodo As XmlNode = Doc.SelectSingleNode(SECCION_PARAMETROS_LIB)
            If Nodo Is Nothing = False AndAlso Nodo.ChildNodes.Count <> 0 Then
                For i As Integer = 0 To Nodo.ChildNodes.Count - 1
                    Dim NodoCampo As XmlNode = Nodo.ChildNodes(i)
                    If NodoCampo Is Nothing = False AndAlso NodoCampo.NodeType = XmlNodeType.Element Then
                        ' Comments are passed over. Each setting must carry a name attribute; one
                        ' without it ends the loop through the catch.
                        Dim nombre As String = NodoCampo.Attributes.GetNamedItem("name").Value

                        Dim valor As String = ""    'Si no hay VALUE le asignamos EMPTY
                        Dim NodoValue As XmlNodeList = NodoCampo.SelectNodes("value")
                        If IsNothing(NodoValue) = False And NodoValue.Count >= 1 Then
                            valor = NodoValue(0).InnerText

                        End If
                        ' A repeated name overwrites the earlier entry, so the last occurrence
                        ' wins.
                        hstConfigParamsLoaded(nombre) = valor

                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VALIDACIÓN",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            MainMDI.DoTrace(SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS.ERROR,
                        ex.ToString)
        End Try
        Return hstConfigParamsLoaded

    End Function
End Class
