Imports ConfigLibTpvPC.SistemaTrazas

''' <summary>
''' Looks up one USB device by vendor and product id, then reports the result to the user in a
''' message box and to the trace log with every device that was checked.
''' </summary>
Public Class MisDevices
    ''' <param name="strfVID"></param>
    ''' <param name="strfPID"></param>
    ''' <param name="strfInfoNCom"></param>
    ''' <remarks>No cambiar este método</remarks>
    Friend Shared Sub GetUSBInfo(strfVID As String, strfPID As String, strfInfoNCom As String)
        Dim CSR As String = "GetUSBInfo"
        Dim s As String = ""
        Dim Nivel As SisTrazasGen.NIVEL_TRAZAS = SisTrazasGen.NIVEL_TRAZAS.INFO

        Try

            s = String.Format("{0} para VID={1}, PID={2}", CSR, strfVID, strfPID)
            MainMDI.DoTrace(SisTrazasGen.NIVEL_TRAZAS.INFO, s)
            ' If GetUSBDevices returns Nothing, the method shows an error, traces it at ERROR
            ' level and returns without searching.
            Dim usbs As List(Of USBDeviceInfo) = USBDeviceInfo.GetUSBDevices()

            If usbs Is Nothing Then
                s = String.Format("{0}: no se ha podido detectar info sobre dispositivos USB.", CSR)
                MessageBox.Show(s, "Info dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Nivel = SisTrazasGen.NIVEL_TRAZAS.ERROR
                MainMDI.DoTrace(Nivel, s)
                Exit Sub
            End If

            s = String.Format("{0}: se detectaron {1} dispositivos USB.", CSR, usbs.Count)
            Nivel = SisTrazasGen.NIVEL_TRAZAS.INFO
            MainMDI.DoTrace(Nivel, s)

            'Lo primero que vamos a hacer es comprobar que el dispositivo USB está conectado
            Dim listaDev As New System.Text.StringBuilder
            Dim sDev As String = ""
            Dim encontrado As Boolean = False
            Dim strlinea As String = ""
            Dim strNomDevice As String = ""

            ' Each device visited is appended to listaDev before it is tested, so the logged list
            ' runs up to and including the match. The loop stops at the first device that matches.
            For Each usbd As USBDeviceInfo In usbs

                sDev = String.Format("Nombre: {0}{1}Device ID: {2}{3}PNP Device ID: {4}{5}Descripción: {6}{7}Caption: {8}{9}{10}",
                                     usbd.Name, vbCrLf, usbd.DeviceID, vbCrLf, usbd.PNPDeviceID, vbCrLf, usbd.Description, vbCrLf, usbd.Caption, vbCrLf, vbCrLf)

                listaDev.Append(sDev)

                ' Matching is by substring: the VID is searched in DeviceID and the PID in
                ' PNPDeviceID. InStr returns a 1-based position, or 0 when the text is absent. For
                ' example, strfVID "0483" matches any DeviceID that contains "0483". An empty VID
                ' or PID makes InStr return 1, so that part matches any device.
                If InStr(usbd.DeviceID, strfVID) > 0 AndAlso InStr(usbd.PNPDeviceID, strfPID) > 0 Then
                    strlinea = sDev
                    strNomDevice = usbd.Name
                    encontrado = True
                    Exit For
                End If
            Next

            If encontrado Then
                s = String.Format("Se ha detectado un dispositivo con VID={0} y PID={1}.{2}Está conectado en '{3}'.",
                                  strfVID, strfPID, vbCrLf, strNomDevice)

                ' The COM-number hint is added only when strfInfoNCom is non-blank after trimming.
                If Trim(strfInfoNCom) <> "" Then
                    Dim strMsgNcom As String = String.Format("{0}Para comprobar que el número de COM utilizado es realmente '{1}', puede revisarlo en su administrador de dispositivos.", vbCrLf, strfInfoNCom)
                    s &= strMsgNcom
                End If

                MessageBox.Show(s, "Info dispositivo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Nivel = SisTrazasGen.NIVEL_TRAZAS.INFO
            Else
                s = "El dispositivo no se ha detectado. "
                MessageBox.Show(s, "Info dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The message box shows only the short text. The device list is appended
                ' afterwards, so it goes only into the trace.
                s &= vbCrLf & "Lista dispositivos: " & vbCrLf & listaDev.ToString
                Nivel = SisTrazasGen.NIVEL_TRAZAS.ERROR
            End If

            ' When no device matched, strlinea is still empty, so "--" is followed directly by the
            ' checked list.
            MainMDI.DoTrace(Nivel, s & "--" & strlinea & vbCrLf & "LISTA CHEQUEADA: " & vbCrLf & listaDev.ToString)

        Catch ex As Exception
            ' Exceptions are shown and traced at ERROR level, not rethrown, so callers never see a
            ' failure.
            MessageBox.Show(ex.Message, "Excepción", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(SisTrazasGen.NIVEL_TRAZAS.ERROR, ex.ToString)
        End Try
    End Sub
End Class
