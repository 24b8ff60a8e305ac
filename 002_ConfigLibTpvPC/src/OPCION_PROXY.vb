''' <summary>
''' Implicit values INFO=0 to AUTOSCRIPT=3; reordering changes them.
''' </summary>
Friend Enum OPCION_PROXY
    INFO
    NO_PROXY
    MANUAL_PROXY
    AUTOSCRIPT
End Enum
