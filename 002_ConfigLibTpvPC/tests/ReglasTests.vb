''' <summary>
''' Runs the configurator's rules against the config files that Instalacion points at. The private
''' helpers Own and Remove read and delete appSettings entries directly with XmlDocument, so tests
''' can check what was written to disk as well as what was returned. Several tests change shared
''' settings through SetPM, and some restore them in Finally. The xUnit collection attribute keeps
''' these tests from running in parallel with others in the same collection. Dialogs is held in
''' Using so its Seen list can be compared with the expected error texts.
''' </summary>
<Collection("Configurador")>
Public Class ReglasTests

    ''' <summary>
    ''' Returns Nothing when the key is absent. The key is pasted unescaped into the XPath, so it
    ''' must not contain a single quote.
    ''' </summary>
    Private Shared Function Own(key As String) As String
        Dim doc As New XmlDocument()
        doc.Load(Instalacion.OwnConfig)
        Dim node = doc.SelectSingleNode("//appSettings/add[@key='" & key & "']")
        Return If(node Is Nothing, Nothing, node.Attributes("value").Value)
    End Function

    ''' <summary>
    ''' The file is saved even when the key was already absent.
    ''' </summary>
    Private Shared Sub Remove(key As String)
        Dim doc As New XmlDocument()
        doc.Load(Instalacion.OwnConfig)
        Dim node = doc.SelectSingleNode("//appSettings/add[@key='" & key & "']")
        If node IsNot Nothing Then node.ParentNode.RemoveChild(node)
        doc.Save(Instalacion.OwnConfig)
    End Sub

    <Fact>
    Public Sub GetPMWritesMissingDefaultsAndKeepsNumbersNumeric()
        ' SetPM then Remove leaves the key absent, whatever earlier tests stored. GetPM is then
        ' expected to return the default VID_11CA and write it back to the file.
        Instalacion.SetPM("DATAFONO_USB_VID", "")
        Remove("DATAFONO_USB_VID")
        Assert.Equal("VID_11CA", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.DATAFONO_USB_VID))
        Assert.Equal("VID_11CA", Own("DATAFONO_USB_VID"))

        ' With the numeric flag, spaces are trimmed (" 7 " gives "7"). A non-number comes back
        ' as-is without the flag, but with the flag it is replaced by 50, which is also saved.
        Instalacion.SetPM("SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO", " 7 ")
        Assert.Equal("7", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO, True))
        Instalacion.SetPM("SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO", "siete")
        Assert.Equal("siete", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO, False))
        Assert.Equal("50", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO, True))
        Assert.Equal("50", Own("SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO"))

        ' For this key a non-number gives "0" rather than 50, so the fallback differs per key.
        ' Index 99 is outside the enumerated settings and gives "".
        Instalacion.SetPM("PROXY_MANUAL_PORT", "abc")
        Assert.Equal("0", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT, True))
        Instalacion.SetPM("PROXY_MANUAL_PORT", "")
        Assert.Equal("", configDefs.GetPM(99))
    End Sub

    <Fact>
    Public Sub SaveLibPMChangesOnlyExistingSettingsThatGetLibConfigParamsReads()
        ' One valued setting, a comment node and a setting with no value element.
        Dim file As String = Path.Combine(Instalacion.Root, "reglas.exe.config")
        IO.File.WriteAllText(file, "<configuration><applicationSettings><WinSvcWebApiTpvPCRedsys.Properties.Settings>" &
                             "<setting name=""Terminal""><value>9</value></setting><!-- comentario --><setting name=""SinValor"" />" &
                             "</WinSvcWebApiTpvPCRedsys.Properties.Settings></applicationSettings></configuration>")
        Instalacion.SetPM("LIBRERIA_ALERTA_NOMBRE_FICHERO_CONFIGURACION", "reglas.exe.config")
        Try
            ' Terminal exists and is updated; Nuevo does not exist and must not be added.
            configDefs.SaveLibPM("Terminal", "12")
            configDefs.SaveLibPM("Nuevo", "x")
            Dim pm As Hashtable
            Using d As New Dialogs()
                pm = configDefs.GetLibConfigParams()
                ' Reading must show no dialog, even with the comment and the empty setting
                ' present.
                Assert.Empty(d.Seen)
            End Using
            ' The comment is not counted, and SinValor reads as "".
            Assert.Equal(2, pm.Count)
            Assert.Equal("12", pm("Terminal"))
            Assert.Equal("", pm("SinValor"))
            Assert.DoesNotContain("Nuevo", IO.File.ReadAllText(file))
        Finally
            Instalacion.SetPM("LIBRERIA_ALERTA_NOMBRE_FICHERO_CONFIGURACION", "WinSvcWebApiTpvPCRedsys.exe.config")
        End Try
    End Sub

    <Fact>
    Public Sub ComDigitsAreReadFromAndComposedIntoThePort()
        Using f As New frmCfgLib()
            ' The digits between COM and the colon, here 12, are expected in the two-digit box.
            f.txtPuertoCOM.Text = "COM12:9600,N,8,1"
            f.CogeComNumber()
            Assert.Equal("12", f.txtCom2Digits.Text)
            f.txtCom2Digits.Text = "3"
            ' The handler is private, so it is invoked by reflection; only the number changes and
            ' the :9600,N,8,1 suffix stays.
            Instalacion.CallPrivate(f, "txtCom2Digits_Leave", Nothing, EventArgs.Empty)
            Assert.Equal("COM3:9600,N,8,1", f.txtPuertoCOM.Text)
            Using d As New Dialogs()
                f.txtCom2Digits.Text = "tres"
                Instalacion.CallPrivate(f, "txtCom2Digits_Leave", Nothing, EventArgs.Empty)
                Assert.Equal({"Error: Valor numérico obligatorio"}, d.Seen.ToArray())
            End Using
            Assert.Equal("COM3:9600,N,8,1", f.txtPuertoCOM.Text)
            ' An empty port still yields the number followed by a colon.
            f.txtPuertoCOM.Text = ""
            f.txtCom2Digits.Text = "4"
            Instalacion.CallPrivate(f, "txtCom2Digits_Leave", Nothing, EventArgs.Empty)
            Assert.Equal("COM4:", f.txtPuertoCOM.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FieldChecksStopAtTheFirstFailingBoxInOrder()
        ' Each call stops at the first failing box. First the blank version (whitespace counts as
        ' missing) is reported, not the empty key. Next, the "x" terminal is reported. Then -1
        ' passes as numeric. So there are exactly two messages.
        Using f As New frmCfgLib(), d As New Dialogs()
            f.txtComercio.Text = "1"
            f.txtVersion.Text = " "
            f.txtClaveFirma.Text = ""
            f.txtTerminal.Text = "x"
            Assert.False(f.PMEstanOK())
            f.txtVersion.Text = "6.1"
            f.txtClaveFirma.Text = "k"
            Assert.False(f.PMEstanOK())
            f.txtTerminal.Text = "-1"
            f.txtCom2Digits.Text = "8"
            Assert.True(f.PMEstanOK())
            Assert.Equal({"Error: Falta valor obligatorio", "Error: Valor numérico obligatorio"}, d.Seen.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub StoredPasswordRoundTrips()
        ' Any text that GetBlackPass never produced is expected back unchanged from GetWhitePass.
        Dim black As String = MyMagic.GetBlackPass("s3cr3to")
        Assert.NotEqual("s3cr3to", black)
        Assert.Equal("s3cr3to", MyMagic.GetWhitePass(black))
        Assert.Equal("sin cifrar", MyMagic.GetWhitePass("sin cifrar"))
    End Sub
End Class
