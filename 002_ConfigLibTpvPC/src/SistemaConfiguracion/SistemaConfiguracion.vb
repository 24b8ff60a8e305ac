Imports System.Windows.Forms
Imports System.Configuration
Imports System.Xml
Imports System.Collections.Specialized

Namespace SistemaConfiguracion
Friend Class SisConfigGen

    Sub New()
    End Sub


End Class
Class SisConfigWebConfig
    Inherits SisConfigGen
    Friend Const APP_SETTINGS As String = "appSettings"

    Public Sub New()
    End Sub

    Public Shared Sub SetPM(ByVal strfKey As String, ByVal strfValor As String)

        SaveKey(strfKey, strfValor, APP_SETTINGS)

    End Sub


    Public Shared Sub RefrescaMiWebConfig()
        ConfigurationManager.RefreshSection(APP_SETTINGS)
    End Sub

    ''' <summary>
    ''' Returns the value stored under strfKey. A missing key is written with the default and
    ''' returned untrimmed. A stored value is trimmed. If any read fails, the default is returned
    ''' and written.
    ''' </summary>
    Friend Shared Function SetGetPM(ByVal strfKey As String,
                            ByVal strfValDef As String, ByVal strfSection As String,
                            ByVal bfMustBeNumeric As Boolean) As String
        Dim sVal As String = ""

        Try
            ' Get the AppSettings section, read from the file that SaveKey writes, so that what it
            ' or the ConfigEditor saved is seen (RefreshSection does not re-read it under Mono).
            Dim map As New ExeConfigurationFileMap With {.ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
            Dim Section As KeyValueConfigurationCollection =
                CType(ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None).GetSection(strfSection), AppSettingsSection).Settings

            If Section(strfKey) Is Nothing = False Then
                ' Display the key and value pair if the KeyValuePair exists.
                sVal = Section(strfKey).Value
            Else
                ' Add the KeyValuePair if it does not exist.
                sVal = strfValDef
                SaveKey(strfKey, sVal, strfSection)

                Return sVal
            End If


            'Si hay Trim() pues a la pta, que Trim hay
            If sVal <> "" Then
                sVal = sVal.Trim()
            End If

            'Comprobar si debe ser numérico, si el actual no lo es y el valor por defecto sí
            If bfMustBeNumeric AndAlso IsNumeric(strfValDef) AndAlso Not IsNumeric(sVal) Then

                'Asignar por defecto a actual
                sVal = strfValDef
                SaveKey(strfKey, sVal, strfSection)
            End If


        Catch ex As Exception
            sVal = strfValDef
            SaveKey(strfKey, sVal, strfSection)
        End Try

        Return sVal
    End Function

    Private Shared Sub SaveKey(ByRef strfKey As String, ByRef strfVal As String,
                        ByVal strfSection As String)
        Try
            ' A nested section path such as "a/b" becomes "a//b", so the XPath also matches deeper
            ' descendants.
            strfSection = Replace(strfSection, "/", "//")
            Dim doc As New XmlDocument

            doc.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            Dim addNode As XmlElement
            Try
                Dim existingNode As XmlNode = doc.SelectSingleNode("//" & strfSection & "/add[@key='" & strfKey & "']")
                If Not existingNode Is Nothing Then
                    ' The old entry is removed and the new one is added at the end of the section,
                    ' so a key never appears twice.
                    existingNode.ParentNode.RemoveChild(existingNode)
                End If
            Catch ex As Exception

            End Try
            addNode = doc.CreateElement("add")
            addNode.SetAttribute("key", strfKey)
            addNode.SetAttribute("value", strfVal)
            ' If the section node is missing this throws, and the outer Catch drops the save
            ' without notice.
            doc.SelectSingleNode("//" & strfSection).AppendChild(addNode)
            doc.Save(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            ' The section is refreshed so ConfigurationManager returns the value just saved.
            ConfigurationManager.RefreshSection(Replace(strfSection, "//", "/"))
        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
