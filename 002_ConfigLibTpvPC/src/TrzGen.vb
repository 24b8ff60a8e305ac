''' <summary>
''' Builds a trace line of the form "[thread id]dd/MM/yyyy HH:mm:ss.fff-&gt; text" and passes it to
''' the given SisTrazasGen while holding a lock on pSyncTrz, so callers sharing that object write
''' one line at a time. The timestamp is taken before waiting for the lock. Nothing is written when
''' the lock object or the sink is Nothing, and exceptions from the sink are swallowed.
''' </summary>
Friend Module TrzGen
    Public Sub GenTrace(ByVal wfLevel As SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS,
                       ByRef strfTxt As String, ByRef pSyncTrz As Object,
                       ByRef pfTrz As SistemaTrazas.SisTrazasGen)
        If pSyncTrz Is Nothing Then Return
        Dim strFechaHora As String = Now.ToString("dd/MM/yyyy HH:mm:ss.fff")
        SyncLock pSyncTrz
            If Not pfTrz Is Nothing Then
                Dim strTrz As String = "[" & AppDomain.GetCurrentThreadId() & "]" &
                                        strFechaHora & "->"
                If Not String.IsNullOrEmpty(strfTxt) Then
                    strTrz &= " " & strfTxt
                Else
                    'Mantenemos las trazas con el mismo patron
                    strTrz &= String.Empty
                End If
                Try
                    pfTrz.AgregarTraza(wfLevel, strTrz)
                Catch ex As Exception
                End Try
            End If
        End SyncLock
    End Sub
End Module
