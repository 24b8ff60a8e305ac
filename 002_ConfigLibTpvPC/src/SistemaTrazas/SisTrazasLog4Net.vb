' Sends trace text to a log4net logger named "Trazas", configured from log4net.config in the
' application directory, and puts a method name taken from the call stack in front of each
' message. AgregarTraza picks the log4net level. The private level methods check that the level is
' enabled before ExtraerInfo builds the message. SetNewFile points the root FileAppender at a new
' file while running, then writes that path back into the config file through WriteConfig and
' SetAttribute, so later instances start with it.
Imports log4net
Imports log4net.Appender

Namespace SistemaTrazas
    Friend Class SisTrazasLog4Net
        Inherits SisTrazasGen
        'OJO este log4net.config debe estar en la misma ruta del ejecutable
        'En Properties del config de Vs->Copiar en el directorio de salida
        'Para no tener que andar con rutas lo metemos en el directorio 
        'de ejecucion que no cambia y no tiene que saber la ruta el usuario
        Protected m_iLogger As ILog = Nothing
        Private LOG4NET_FILE_CONFIG As String

        Private Enum Log4NetConfigItem
            FICHERO_LOG
        End Enum
        Public Sub New()
            LOG4NET_FILE_CONFIG = UsoGeneral.UG.GetLog4NetFileConfig
            Try
                ' Any failure here is swallowed and m_iLogger stays Nothing.
                log4net.Config.XmlConfigurator.Configure(New Uri(LOG4NET_FILE_CONFIG))
                m_iLogger = log4net.LogManager.GetLogger("Trazas")
            Catch ex As Exception
            End Try
        End Sub
        Public Sub SetNewFile(ByVal strfNewFile As String)
            Try
                ' Takes the first FileAppender attached to the root logger. If there is none,
                ' appender is Nothing, the next line throws, and the catch leaves both logging and
                ' the config file unchanged.
                Dim appender As FileAppender =
                    CType(LogManager.GetRepository(), log4net.Repository.Hierarchy.Hierarchy).Root.Appenders.OfType(Of FileAppender)().FirstOrDefault()

                appender.File = strfNewFile
                ' Setting File alone does not redirect output; ActivateOptions reopens the
                ' appender on the new path. The config file is rewritten only after this succeeds.
                appender.ActivateOptions()
                WriteConfig(Log4NetConfigItem.FICHERO_LOG, strfNewFile)
            Catch ex As Exception
            End Try
        End Sub

        Public Overrides Sub AgregarTraza(ByVal wfNivel As NIVEL_TRAZAS, ByVal strfTexto As String)
            Select Case wfNivel
                Case NIVEL_TRAZAS.FATAL
                    Fatal(strfTexto)
                Case NIVEL_TRAZAS.[ERROR]
                    [Error](strfTexto)
                Case NIVEL_TRAZAS.WARN
                    Warning(strfTexto)
                Case NIVEL_TRAZAS.INFO
                    Info(strfTexto)
                Case NIVEL_TRAZAS.DEBUG
                    [Debug](strfTexto)
                ' OFF and ALL are accepted but write nothing.
                Case NIVEL_TRAZAS.OFF
                Case NIVEL_TRAZAS.ALL
            End Select
        End Sub
        Private Shared Function ExtraerInfo(ByVal strfTxt As String) As String
            ' Frame 0 is ExtraerInfo, 1 is the level method and 2 is AgregarTraza. When the call
            ' comes through TrzGen.GenTrace, frame 3 is GenTrace, so frame 5 is the caller of
            ' whatever called GenTrace. A different call depth gives a different name.
            Dim strNomMetodo As String = New StackFrame(5, True).GetMethod().Name.ToString()
            Return "[" & strNomMetodo & "]" & strfTxt
        End Function
        Private Sub Fatal(ByRef strfTxt As String)
            ' Checking the level first avoids the stack walk in ExtraerInfo when the level is
            ' disabled.
            If m_iLogger.IsFatalEnabled Then
                m_iLogger.Fatal(ExtraerInfo(strfTxt))
            End If
        End Sub
        Private Sub [Error](ByRef strfTxt As String)
            If m_iLogger.IsErrorEnabled Then
                m_iLogger.[Error](ExtraerInfo(strfTxt))
            End If
        End Sub
        Private Sub Warning(ByRef strfTxt As String)
            If m_iLogger.IsWarnEnabled Then
                m_iLogger.Warn(ExtraerInfo(strfTxt))
            End If
        End Sub
        Private Sub Info(ByRef strfTxt As String)
            If m_iLogger.IsInfoEnabled Then
                m_iLogger.Info(ExtraerInfo(strfTxt))
            End If
        End Sub
        Private Sub [Debug](ByRef strfTxt As String)
            If m_iLogger.IsDebugEnabled Then
                m_iLogger.[Debug](ExtraerInfo(strfTxt))
            End If
        End Sub
        Private Sub WriteConfig(ByVal itemConfig As Log4NetConfigItem, ByVal value As Object)
            Try
                Dim doc As New Xml.XmlDocument()
                doc.Load(LOG4NET_FILE_CONFIG)
                Dim navigator As Xml.XPath.XPathNavigator = doc.CreateNavigator()
                Try

                    Dim expression As Xml.XPath.XPathExpression = Nothing
                    Select Case itemConfig
                        Case Log4NetConfigItem.FICHERO_LOG
                            ' Matches every file element under any appender, so every appender
                            ' listed in the config gets the new path, not just the one changed in
                            ' SetNewFile.
                            expression = navigator.Compile("/configuration/log4net/appender/file")
                    End Select
                    If expression Is Nothing Then Exit Sub
                    Dim iterator As Xml.XPath.XPathNodeIterator = navigator.[Select](expression)
                    Do While iterator.MoveNext()
                        Dim nav As Xml.XPath.XPathNavigator = iterator.Current.Clone()
                        Select Case itemConfig
                            Case Log4NetConfigItem.FICHERO_LOG
                                ' navigator is still at the document root, so its NamespaceURI is
                                ' empty and the value attribute is matched without a namespace.
                                SetAttribute(nav, String.Empty, "value", navigator.NamespaceURI, value.ToString())
                                Exit Select
                        End Select
                    Loop
                    ' The file is saved only when the loop finishes. An error in the inner block
                    ' is printed to the console and leaves the file as it was. A load failure is
                    ' swallowed by the outer catch.
                    doc.Save(LOG4NET_FILE_CONFIG)
                Catch exp As Exception
                    Console.WriteLine(exp.Message)
                End Try
            Catch exp As Exception

            End Try
        End Sub
        Private Shared Sub SetAttribute(ByVal navigator As Xml.XPath.XPathNavigator, ByVal prefix As String, ByVal localName As String, ByVal namespaceURI As String, ByVal value As String)
            If navigator.CanEdit Then
                ' An existing value attribute is updated and the navigator moves back to the
                ' element; a missing one is created. A navigator that cannot edit changes nothing.
                If navigator.MoveToAttribute(localName, namespaceURI) Then
                    navigator.SetValue(value)
                    navigator.MoveToParent()
                Else
                    navigator.CreateAttribute(prefix, localName, namespaceURI, value)
                End If
            End If
        End Sub
    End Class

End Namespace
