using System.Runtime.InteropServices;
using System.Collections.Generic;
using System;
using System.Text;

namespace WinSvcWebApiTpvPCRedsys
{
    class TpvPcLatente
    {
        // Librería dinámica TPVPC Latente:

        // INICIALIZACIÓN LATENTE PARA SERVIDOR
        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllIniTpvpcLatente( // Realiza las comprobaciones y operaciones necesarias para dejar latente la gestión del datáfono.
            String cComercio, // Código de comercio asignado por el banco.
            String cTerminal, // Número de terminal asignado por el banco, ya reducido a 3 enteros. Valores: De "1" a "100"
            String cClaveFirma, // Clave de operaciones asignada a este terminal, para la firma de las operaciones. La asigna el banco.
            String cConfPuerto, // Conjunto de parámetros de configuración de los puertos serie/usb.
            // Para los puertos serie de 9 pines: 'COM1:9600,DATOS,8,NO,NO' / 'COM2:9600,DATOS,8,NO,NO' / 'COM3:9600,DATOS,8,NO,NO' / 'COM4:9600,DATOS,8,NO,NO'
            // 'COM10:9600,DATOS,8,NO,NO' (Usar esta sintaxis solo para puertos del 10 en adelante. Puertos del 1 al 9 seguir con la sintaxis habitual)
            // Para los puertos USB: 'USB'  (En esta opción para los terminales de sobremesa, el parámetro cClaveFirma debe recibir un espacio en blanco)
            String cVersion // Versión del controlador de la impresora, utilizada en los terminales con booter. ver 2.05.0
            );

        // INICIALIZACIÓN LATENTE PARA PDA
        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllIniTpvpcLatenteExt( // Realiza las comprobaciones y operaciones necesarias para dejar latente la gestión del datáfono.
            String cUser, // Nombre de usuario
            String cClave, // Clave de operaciones del usuario
            String cModo // Entorno donde triparemos: Real / Sim
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllParaTpvpcLatente();

        // Método para realizar transacciones
        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperPinPad( // Realiza las operaciones básicas con el Pinpad periférico a partir de los valores de entrada.
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Puede ir en blanco si opcionalFactura esta a TRUE.
            String cTipoOper,   // Tipo de operación a realizar. Valores: 0 - venta. 3 - DAE. 4 - devolución. 7 - anulación. 53 - Autorización preventiva.
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperManualExt( // Realiza las operaciones básicas utilizando datos introducidos manualmente con parámetros de la aplicación.
            String cTarjeta,    // Número de la tarjeta con la que operar. Puede ir en blanco si opcionalTarjeta esta a TRUE. (obsoleto: sólo válido para retrocompatibilidad con Redsys)
            String cCaducidad,  // Mes/Año de caducidad de la tarjeta con la que se va a realizar la operación. Puede ir en blanco si opcionalCaducidad esta a TRUE. (obsoleto: sólo válido para retrocompatibilidad con Redsys)
            String cCVC2,       // CVC2 de la tarjeta que se indica ó se obtiene directamente del cajero. Rellenar obligatoriamente a ceros cuando no se utilice CVC2 en las operaciones de devolución/venta al llamar a esta función de DLL.
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Puede ir en blanco si opcionalFactura esta a TRUE.
            String cTipoOper,   // Tipo de operación a realizar. Valores: 0 - venta. 4 - devolución.
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperComContable( // Realiza comprobación de Importe y Factura con la operación anterior
            String cNumPedido,  // Número de pedido de la operación realizada
            String cRTSOriginal,// Referencia Tramitación del comercio de la operación realizada
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Debe coincidir con el de la operación original.
            String cTipoOper,   // Tipo de operación a realizar. Valores: 2 - Comprobación: Realizar previo a la devolución. 7 - Confirmación de Anulación: Para confirmar una devolución. 
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperComContableTerminal( // Realiza comprobación de Importe y Factura con la operación anterior
            String cNumTerminal,// Número de terminal con el que se ha realizado la venta/devolución original.
            String cNumPedido,  // Número de pedido de la operación realizada
            String cRTSOriginal,// Referencia Tramitación del comercio de la operación realizada
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Debe coincidir con el de la operación original.
            String cTipoOper,   // Tipo de operación a realizar. Valores: 2 - Comprobación: Realizar previo a la devolución. 7 - Confirmación de Anulación: Para confirmar una devolución. 
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        // Para marcas que validan la devolución con la tarjeta en autorizaciones anteriores
        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllComContableTrj(
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Debe coincidir con el de la operación original.
            String cNumPedido,  // Número de pedido de la operación realizada
            String cRTSOriginal,// Referencia Tramitación del comercio de la operación realizada
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );        

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllDevSinOrigTrj(
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Debe coincidir con el de la operación original.
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            ); 
     
            [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperDevSinOrig(
            String cTarjeta,    // Número de la tarjeta con la que operar. Puede ir en blanco si opcionalTarjeta esta a TRUE. (obsoleto: sólo válido para retrocompatibilidad con Redsys)
            String cCaducidad,  // Mes/Año de caducidad de la tarjeta con la que se va a realizar la operación. Puede ir en blanco si opcionalCaducidad esta a TRUE. (obsoleto: sólo válido para retrocompatibilidad con Redsys)
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Debe coincidir con el de la operación original.
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );          

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperConsulta( // Realiza una consulta de operaciones en base a los datos recibidos en los parámetros de entrada.
            String cNumPedido,  // Número de pedido de la operación de la que se quiere realizar la consulta. Es obligatorio puesto que es el único dato que la identifica en el TPVPC.           
            String cRTS,        // Referencia Tramitación del comercio de la operación realizada. Obtenemos desde DLL.
            String cFactura,    // Número de factura o concepto de la operación
            String cFechaIni,   // Fecha inicio de la consulta "YYMMDD"
            String cFechaFin,   // Fecha fin de la consulta "YYMMDD"
            String cTipo,       // Tipo operación a consultar especificado: 1: Ventas / 2: Devoluciones / 3: Cierres / 
            String cResultado,  // 0: Todas / 1: Aceptadas/ 2: Denegadas 
            String cNumPagina,  // Página de la consulta a recuperar (Vamos trayendo páginas válidas y lo recuperamos su contenido, hasta obtener 0 registros).
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 4000 bytes.
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperTotales( // Realiza una consulta de operaciones en base a los datos recibidos en los parámetros de entrada.
            String cFecha,          // Fecha de un día en concreto yyMMDD. ( Si no se informa funciona como parámetros cDesgloseVM/MRC)
            String cDesgloseVM,     // Indicador SI informamos el desglose VISA MASTER. Por defecto informadoa SI (se informa "S","X" "1" o "5" )
            String cDesgloseMarcas, // Desglose Marcas. Por defecto informado a NO ( Informar se detalle por marcas de Visa y/o Mastercard)
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp         // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        // VENTA O DEVOLUCIÓN CON UTILIZACIÓN DE DCC

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperPinPadDCC( // Realiza las operaciones básicas, venta y devolución, con el Pinpad periférico a partir de los valores de entrada. En el mismo método se realiza la llamada al pinpad y la selección de divisa (llamada a TPVPC).
            String cImporte,    // Importe de la operación solicitada. Formato: #.##0,00
            String cFactura,    // Número de factura o concepto de la operación. Puede ir en blanco si opcionalFactura esta a TRUE.
            String cTipoOper,   // Tipo de operación a realizar. Valores: 0 - venta. 4 - devolución.
            String cCodDivisa,  // Divisa escogida para la operación. Recibida a través de fnDllObtenDatosEntradaTrjDCC o fnDllObtenDatosEntradaTrjDCCExt
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperManualDCC( // Realiza las operaciones básicas, venta y devolución, con datos extraidos de la tarjeta introducidos manualmente. En la misma función se realiza la llamada al pinpad y la selección de divisa (llamada a TPVPC).
            String cCodDivisa,  // Divisa escogida para la operación. Recibida a través de fnDllObtenDatosEntradaTrjDCC o fnDllObtenDatosEntradaTrjDCCExt
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 12000 bytes.
            );

        [DllImport("dllTpvpcLatente.dll")]
        public static extern Int32 fnDllOperPagoTjtArchivo(
            String cNumPedido,  // Número de pedido de la operación de la que se quiere realizar la consulta. Es obligatorio puesto que es el único dato que la identifica en el TPVPC.           
            String cRTSOriginal,// Referencia Tramitación del comercio de la operación realizada. Obtenemos desde DLL.
            String cFactura,    // Número de factura o concepto de la operación
            StringBuilder cXMLResp, // Buffer que aloja la salida de datos de la operación realizada en formato XML: respuesta de la operación o descripción del error
            int iTamMaxResp     // Tamaño del buffer de respuesta XML que recibimos informado del mismo. Como mínimo debe de ser de 4000 bytes.            
            );


        // Otras funciones:
        public static bool error_can_be_retried(string ErrorCode)
        {
            Dictionary<String, String> Dicc = new Dictionary<String, String>() {
                {"SOAP-TPVPC0000","Se ha producido un error al validar el mensaje."},             
                {"SOAP-TPVPC0001","Error genérico."},             
                {"SOAP-TPVPC0004","El mensaje no contiene los elementos requeridos."},             
                {"SOAP-TPVPC0005","Algunos elementos no contienen los valores esperados."},             
                {"SOAP-TPVPC0007","Se ha producido un error desconocido."},             
                {"TPVPC0014","Se ha producido un error en el sistema. Inténtelo más tarde, o póngase en contacto con el Administrador."},             
                {"TPVPC0020","Se ha producido un error al realizar la operación. Inténtelo de nuevo."},             
                {"TPVPC0030","El sistema está ocupado. Reinténtelo de nuevo en unos instantes. Si el problema persiste, póngase en contacto con su administrador."},             
                {"TPVPC0031","Se ha producido un error al realizar la operación. Inténtelo de nuevo."},             
                {"TPVPC0032","El sistema no puede acceder a las operaciones requeridas en este momento."},             
                {"TPVPC0037","El sistema no puede acceder al usuario especificado en este momento."},             
                {"TPVPC0040","El sistema no ha podido completar la operación especificada. Por favor, inténtelo de nuevo."},             
                {"TPVPC0059","El sistema no puede acceder al terminal especificado. Asegúrese de que el terminal existe, e intente de nuevo la operación."},             
                {"TPVPC0061","El sistema no ha podido completar la operación especificada. Por favor, inténtelo de nuevo."},             
                {"TPVPC0063","El sistema no ha podido completar la operación especificada. Por favor, inténtelo de nuevo."},             
                {"TPVPC0087","El sistema está ocupado. Reinténtelo de nuevo en unos instantes. Si el problema persiste, póngase en contacto con su administrador."},             
                {"TPVPC0089","Se ha producido un error al realizar la operación. Inténtelo de nuevo."},             
                {"TPVPC0092","Se ha producido un error al realizar la operación. Inténtelo de nuevo."},             
                {"TPVPC0093","Se ha producido un error al realizar la operación. Inténtelo de nuevo."},             
                {"TPVPC0135","Error al tratar mensaje PUP."},			
                {"TPVPC_EMV0000","Error interno en el protocolo TPVPC EMV."},			
                {"TPVPC_EMV0001","Error interno en el protocolo TPVPC EMV."},			
                {"TPVPC_EMV0002","Error interno en el protocolo TPVPC EMV."},			
                {"TPVPC_EMV0003","Error interno en el protocolo TPVPC EMV."},			
                {"TPVPC_EMV0004","Error en el proceso TLS."},             
                {"TPVPC_EMV0006","Terminal no Operativo. Sin Claves Simétricas."},             
                {"TPV-PC_EMV0000","Error interno en el protocolo TPVPC EMV."},			
                {"TPV-PC_EMV0001","Error interno en el protocolo TPVPC EMV."},			
                {"TPV-PC_EMV0002","Error interno en el protocolo TPVPC EMV."},			
                {"TPV-PC_EMV0003","Error interno en el protocolo TPVPC EMV."},			
                {"TPV-PC_EMV0004","Error en el proceso TLS."},             
                {"TPV-PC_EMV0006","Terminal no Operativo. Sin Claves Simétricas."},			
                {"AX-TPVPC0002","Error en la comunicación con TPVPC. Revisar conexión con Internet."},             
                {"AX-TPVPC0003","Error en la comunicación con el PinPad. Revise configuración y conexión física con el dispositivo."},             
                {"AX-TPVPC0004","Problema en la configuración del Puerto de comunicaciones."},             
                {"AX-TPVPC0005","Error en el componente ActiveX de comunicación con Pinpad. Es necesario reinstalar aplicación."},             
                {"AX-TPVPC0006","Error en el PinPad, mensaje recibido no valido."},			
                {"AX-TPV-PC0002","Error en la comunicación con TPVPC. Revisar conexión con Internet."},             
                {"AX-TPV-PC0003","Error en la comunicación con el PinPad. Revise configuración y conexión física con el dispositivo."},             
                {"AX-TPV-PC0004","Problema en la configuración del Puerto de comunicaciones."},             
                {"AX-TPV-PC0005","Error en el componente ActiveX de comunicación con Pinpad. Es necesario reinstalar aplicación."},             
                {"AX-TPV-PC0006","Error en el PinPad, mensaje recibido no valido."},			
            };           
            String retryMsg = string.Empty;
            return Dicc.TryGetValue(ErrorCode, out retryMsg);
        }

        public static string get_error_description_fnDllIniTpvpcLatente(int ErrorCode)
        {
            Dictionary<int, string> Dicc = new Dictionary<int, string>();
            Dicc.Add(-1, "Error Interno del Sistema. Será necesario reiniciar la carga de la librería dinámica. Si el problema persiste, notificar problema a entidad.");
            Dicc.Add(-2, "Error al cargar el XML con los datos de configuración.");
            Dicc.Add(-3, "No se ha especificado ningún valor en el elemento datosConf/datosComercio/comercio.");
            Dicc.Add(-4, "No se ha especificado ningún valor en el elemento datosConf/datosComercio/terminal.");
            Dicc.Add(-5, "No se ha especificado ningún valor en el elemento datosConf/datosComercio/clave.");
            Dicc.Add(-6, "No se ha especificado ningún valor en el elemento datosConf/accesoUsuario/usuario.");
            Dicc.Add(-7, "No se ha especificado ningún valor en el elemento datosConf/accesoUsuario/clave.");
            Dicc.Add(-8, "No se ha especificado ningún valor en el elemento datosConf/modo.");
            Dicc.Add(-9, "No se ha especificado ni acceso con datos de comercio ni usuario. Es obligatorio especificar uno de los dos accesos.");
            Dicc.Add(-10, "No se ha especificado ningún valor en el elemento datosConf/confDispositivo/puerto. Si no se quiere usar un pinpad, no es necesario incluir el elemento confDispositivo. Si se incluye se deben configurar todos los elementos.");
            Dicc.Add(-11, "No se ha especificado ningún valor en el elemento datosConf/confDispositivo/version.");
            Dicc.Add(-12, "Error Interno del sistema.");
            Dicc.Add(-13, "Error al realizar el descubrimiento del PinPad. Se superó el TimeOut máximo de espera.");
            Dicc.Add(-14, "No se pudo iniciar la interfaz gráfica del TPVPC Latente.");
            Dicc.Add(-16, "Problema en la comunicación con el Servicio Web del TPVPC. Revisar conexión a Internet, e intentar una nueva inicialización cuando el servicio esté restablecido.");
            Dicc.Add(-18, "Se envía correctamente la petición al TPVPC, pero alguno de los datos establecidos no es correcto. Revise código de comercio, terminal y la clave de firma.");
            Dicc.Add(-19, "El Pinpad no está configurado correctamente, es necesario contactar con la entidad.");
            Dicc.Add(-20, "El Puerto de comunicación especificado no es correcto.");
            Dicc.Add(-21, "Se ha especificado una versión que es incompatible con el PinPad instalado. Consultar con la entidad el valor correcto.");
            Dicc.Add(-40, "La versión de la librería ha caducado y debe actualizarse.");
            Dicc.Add(-1000, "Excepción en la llamada a la librería.");
            Dicc.Add(-9996, "Reiniciando librería 'TpvPcLatente' por cambios de configuración.");
            Dicc.Add(-9997, "Se ha perdido la comunicación con el PIN-Pad. No disponible para operar");
            Dicc.Add(-9998, "Arrancando librería 'TpvPcLatente'. No disponible para operar.");
            Dicc.Add(-9999, "No se ha llamado a la rutina de inicialización de la librería.");

            string retorno = String.Empty;
            if (!Dicc.TryGetValue(ErrorCode, out retorno))
            {
                retorno = "No hay descripción asociada a este error";
            }
            return retorno;
        }

        public static string get_error_description_fnDllOperPinpad(int ErrorCode)
        {
            Dictionary<int, string> Dicc = new Dictionary<int, string>();
            Dicc.Add(-1, "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función fnDllIniTpvpcLatente. Si el problema persiste contactar con la entidad.");
            Dicc.Add(-2, "Se ha sobrepasado el TimeOut especificado por la aplicación.");
            Dicc.Add(-3, "Error del Sistema. Es necesario reiniciar aplicación.");
            Dicc.Add(-4, "Los datos de entrada no tienen un formato correcto. Revisar lista de parámetros.");
            Dicc.Add(-13, "Alguno de los parametros no es valido. Revisar lista de parámetros.");
            Dicc.Add(-17, "El Tamaño del buffer de respuesta no es suficiente. Se recomienda utilizar el valor indicado en la documentación.");
            Dicc.Add(-18, "El formato de algún parámetro es incorrecto. Por ejemplo, revise que el parámetro cImporte tiene formato #000.00. 3000 euros cImporte=3000.00.");

            string retorno = String.Empty;
            if (!Dicc.TryGetValue(ErrorCode, out retorno))
            {
                retorno = "No hay descripción asociada a este error";
            }
            return retorno;
        }

        public static string get_error_description_codigoRespuestaRedsys(string ErrorCode)
        {
            Int32 MyErrorCode = Convert.ToInt32(ErrorCode);
            Dictionary<int, string> Dicc = new Dictionary<int, string>();
            Dicc.Add(101, "La tarjeta está caducada.");
            Dicc.Add(102, "Tarjeta bloqueada por el banco emisor.");
            Dicc.Add(104, "Operación no permitida para esa tarjeta o terminal.");
            Dicc.Add(106, "Intentos de PIN excedidos.");
            Dicc.Add(107, "Por favor, contacte con el banco emisor de la tarjeta.");
            Dicc.Add(109, "Identificación inválida de terminal o establecimiento.");
            Dicc.Add(110, "Importe inválido.");
            Dicc.Add(112, "Se requiere PIN obligatorio.");
            Dicc.Add(114, "Tarjeta no soporta el tipo de operación solicitado.");
            Dicc.Add(116, "Disponible insuficiente.");
            Dicc.Add(117, "PIN incorrecto.");
            Dicc.Add(118, "Tarjeta no registrada.");
            Dicc.Add(119, "Desconocido.");
            Dicc.Add(120, "Operaciones denegadas por SIS.");
            Dicc.Add(121, "Excede límite de importe en anticipos de efectivo.");
            Dicc.Add(122, "Denegación por controles sobre el VCA.");
            Dicc.Add(123, "CAUV erróneo.");
            Dicc.Add(124, "Titular necesita cambio de PIN previo a operar.");
            Dicc.Add(125, "Tarjeta no efectiva.");
            Dicc.Add(126, "Bloque de PIN inválido.");
            Dicc.Add(129, "Tarjeta no operativa (error en CVC2).");
            Dicc.Add(130, "Moneda no soportada por el emisor.");
            Dicc.Add(160, "El terminal indica que la operación de consumo CEPS no ha finalizado correctamente.");
            Dicc.Add(161, "Marca no admitida por el emisor.");
            Dicc.Add(167, "Por favor, contacte con el banco emisor de la tarjeta.");
            Dicc.Add(180, "Tarjeta no soportada por el sistema.");
            Dicc.Add(181, "Tarjeta con restricciones débito.");
            Dicc.Add(182, "Tarjeta con restricciones crédito.");
            Dicc.Add(183, "Tarjeta con restricciones débito (cuenta de crédito).");
            Dicc.Add(184, "Error en autenticación.");
            Dicc.Add(185, "Control dispositivos no adaptados EMV.");
            Dicc.Add(187, "Error en criptografía EMV.");
            Dicc.Add(190, "Denegada por el banco emisor de la tarjeta, por diversos motivos.");
            Dicc.Add(191, "Fecha de caducidad errónea.");
            Dicc.Add(192, "Datos de case no encontrados.");
            Dicc.Add(193, "Importe excedido.");
            Dicc.Add(194, "Rechazo por el operador telefónico.");
            Dicc.Add(195, "Obligatorio insertar Chip.");
            Dicc.Add(196, "Obligatorio insertar Chip.");
            Dicc.Add(198, "Denegación DCC para envío de contravalores.");
            Dicc.Add(201, "Tarjeta caducada. Orden de retirar la tarjeta.");
            Dicc.Add(202, "Tarjeta bloqueada por el banco emisor. Orden de retirar la tarjeta.");
            Dicc.Add(204, "Operación no permitida para esa tarjeta o terminal.");
            Dicc.Add(206, "Intentos de PIN excedidos. Retener tarjeta.");
            Dicc.Add(207, "Tarjeta en condiciones especiales. Retener tarjeta.");
            Dicc.Add(208, "Tarjeta bloqueada por el banco emisor. Orden de retirar la tarjeta.");
            Dicc.Add(209, "Tarjeta bloqueada por el banco emisor. Orden de retirar la tarjeta.");
            Dicc.Add(210, "Retención por controles sobre el VCA.");
            Dicc.Add(280, "CVV1/CVC1 o CVV2/CVC2 erróneo. Retener tarjeta.");
            Dicc.Add(290, "Denegada por diversos motivos. Orden de retirar la tarjeta.");
            Dicc.Add(912, "Número de tarjeta inexistente.");

            string retorno = String.Empty;
            if (!Dicc.TryGetValue(MyErrorCode, out retorno))
            {
                retorno = "No hay descripción asociada a este error. Consulte con Redsýs.";
            }
            return retorno;
        }
    }
}
