using System.Net.Http;
using System.ServiceProcess;
using System.Web.Http;
using System.Web.Http.SelfHost;
using log4net;

namespace WinSvcWebApiTpvPCRedsys
{
    #region Códigos de retorno por error Alerta
    /// <summary>
    /// Códigos de error CA
    /// </summary>
    public enum ErroresAlerta
    {
        /// <summary>
        /// Operación Correcta
        /// </summary>
        Success = 0,
        /// <summary>
        /// Excepción inesperada
        /// </summary>
        ExcepcionInesperada = 1,
        /// <summary>
        /// Operación en curso. Reintentar posteriormente
        /// </summary>
        OperacionEnCurso = 2,

        /// <summary>
        /// Excepción en recepción de la petición
        /// </summary>
        ExcepcionRecepcionPeticion = 100,

        /// <summary>
        /// Excepción en el proceso de validación de la petición
        /// </summary>
        ExcepcionValidacionPeticion = 200,

        /// <summary>
        /// Petición no válida
        /// </summary>
        PeticionNoValida = 201,
        
        /// <summary>
        /// Errores de comunicaciones con el host
        /// </summary>
        ErrorComunicacionesQualatro = 300,

        /// <summary>
        /// Denegada Qualatro
        /// </summary>
        DenegadaQualatro = 301,        

        /// <summary>
        /// Transacción en proceso
        /// </summary>
        TransaccionEnProcesoCA = 400,

        /// <summary>
        /// Fallo técnico
        /// </summary>
        TransaccionFalloTecnicoCA = 401,

        /// <summary>
        /// Denegada
        /// </summary>
        TransaccionDenegadaCA = 402,

        /// <summary>
        /// Cancelada Transacción
        /// </summary>
        TransaccionAnuladaCA = 403
    }

    #endregion

    enum RCConfig
    {
        OkNoChanges = 0,
        OkChanges = 1,
        KO = 2
    }
}
