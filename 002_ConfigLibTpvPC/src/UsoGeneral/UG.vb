Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Serialization

Namespace UsoGeneral
Public NotInheritable Class UG


    Private Sub New()
    End Sub

    ''' <summary>
    ''' Puts the caret at the end without selecting text; any error, including a Nothing box, is
    ''' ignored.
    ''' </summary>
    Public Shared Sub PonFocoStartSinSeleccionar(ByRef txtB As TextBox)
        On Error Resume Next
        With txtB
            .Focus()
            If .Text.Length > 0 Then
                .SelectionStart = .Text.Length
            End If
        End With
    End Sub
    Public Shared Function GetLog4NetFileConfig() As String
        ' Based on this library's assembly location, not the current directory.
        Return GetAppPath() & "\log4net.config"
    End Function
    Public Shared Function GetAppFullName() As String
        Return Assembly.GetExecutingAssembly().Location
    End Function
    Public Shared Function GetAppPath() As String
        Return System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    End Function
    ''' <summary>
    ''' Unlike the VB Strings functions, these throw when the range exceeds the string, e.g.
    ''' Left("abc", 5).
    ''' </summary>
    Public Shared Function Left(param As String, length As Integer) As String
        ' Este toma [length] caracteres del punto de partida.
        Return param.Substring(0, length)
    End Function

    Public Shared Function Right(param As String, length As Integer) As String
        ' Segundo, calculamos la posición inicial dentro de la cadena.
        Dim value As Integer = param.Length - length
        ' Este tomamos [lenght] caracteres a partir de la posición inicial.
        Return param.Substring(value, length)
    End Function

    Public Shared Function Mid(param As String, startIndex As Integer, length As Integer) As String
        ' Este toma [length] caracteres a partir de la posición inicial especificada.
        Return param.Substring(startIndex, length)
    End Function

    Public Shared Function Mid(param As String, startIndex As Integer) As String
        ' Este está en sobrecarga y toma los caracteres que inician el punto de partida.
        Return param.Substring(startIndex)
    End Function
    ''' <summary>
    ''' Any failure, including a Nothing object, returns "".
    ''' </summary>
    Public Shared Function XmlObj2String(ByVal objfDocToSerialize As Object, Optional ByVal strfRootName As String = "") As String
        'Lo serializamos
        Try

            Dim xRoot As XmlRootAttribute = Nothing
            If Not String.IsNullOrEmpty(strfRootName) Then
                xRoot = New XmlRootAttribute()
                xRoot.ElementName = strfRootName
            End If

            Dim xs As New Xml.Serialization.XmlSerializer(objfDocToSerialize.GetType(), xRoot)
            Dim xmlSerIgnoreNsp As Xml.Serialization.XmlSerializerNamespaces = New Xml.Serialization.XmlSerializerNamespaces()
            ' The empty prefix mapping stops the serializer adding xsi/xsd namespace declarations.
            xmlSerIgnoreNsp.Add("", "")
            Dim sb As New System.Text.StringBuilder
            Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(sb)

                xs.Serialize(writer, objfDocToSerialize, xmlSerIgnoreNsp)
            End Using
            ' A StringBuilder-backed writer declares utf-16; only the declaration is relabelled,
            ' the text stays a .NET string.
            Return sb.Replace("utf-16", "utf-8", 0, sb.ToString.IndexOf("?>")).ToString


        Catch ex As Exception
        End Try
        Return ""
    End Function

End Class
End Namespace
