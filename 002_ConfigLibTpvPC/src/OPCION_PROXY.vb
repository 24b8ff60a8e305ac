''' <summary>
''' Implicit values INFO=0 to AUTOSCRIPT=3; reordering changes them.
''' </summary>
Friend Enum OPCION_PROXY
    INFO
    NO_PROXY        'Sin proxy, conectar directamente con el destino
    MANUAL_PROXY    'El proxy lo indicamos explicitamente y no recuperamos nada del current user profile. (IP real del PC cliente será la que corresponda a su configuracion). Posible funcionamiento/fallo por proteccion de proxy (recibe la comunicación pero no permite transmitirla al destino)
    AUTOSCRIPT   'El proxy lo obtenemos del current user profile
End Enum
