' Declares an attribute that carries an XML tag name and marks properties of a request holding a
' url and a response with a result, so tag-driven serialization code can map elements to them. The
' response's result starts as "KO" with a no-data description until SetById or direct assignment
' fills it.
Option Explicit On

Imports System.Xml.Serialization
Imports System.Xml

'---------------------------------------
'PARA SERIALIZACION XML DE CLASES OO
'---------------------------------------
<Serializable(), AttributeUsage(AttributeTargets.All)>
Public Class SourceXMLTagAttribute
    Inherits System.Attribute

    ''' <summary>
    ''' Tag name is fixed at construction but can be replaced through Name.
    ''' </summary>
    Private m_TagName As String
    Public Sub New(ByVal TagName As String)
        MyBase.New()
        m_TagName = TagName
    End Sub

    Public Property Name() As String
        Get
            Return m_TagName
        End Get
        Set(ByVal Value As String)
            m_TagName = Value
        End Set
    End Property
End Class
Public Class requestOperacion

	Private Const REQ_ROOT_NAME As String = "requestOperacion"
	Sub New()
		MyBase.New()
	End Sub

	<SourceXMLTag("url")>
	Public Property url As String = ""

	''' <summary>
	''' Root element name expected for request XML.
	''' </summary>
	Public ReadOnly Property ReqRootNodeName As String
		Get
			Return REQ_ROOT_NAME
		End Get
	End Property
End Class

Public Class responseOperacion

    Private Const RSP_ROOT_NAME As String = "responseOperacion"

    Sub New()
        MyBase.New()
    End Sub
    Public Property resultado As New responseOperacionResultado()

	Public ReadOnly Property RspRootNodeName As String
		Get
			Return RSP_ROOT_NAME
		End Get
	End Property

	Public Enum FIELDS_NAME
		codigoRespuesta = 0
		descripcion
		EndOfFields
    End Enum
    ''' <summary>
    ''' The index is parsed as an enum value. 0 sets codigoRespuesta and 1 sets descripcion. Any
    ''' other index, including EndOfFields, leaves resultado unchanged.
    ''' </summary>
    Public Sub SetById(idxf As Integer, strfValue As String)
        Dim e As FIELDS_NAME = FIELDS_NAME.EndOfFields
        If System.Enum.TryParse(idxf.ToString, True, e) = True Then
            Select Case e
                Case FIELDS_NAME.codigoRespuesta
                    resultado.codigoRespuesta = strfValue
                Case FIELDS_NAME.descripcion
                    resultado.descripcion = strfValue
            End Select
        End If
    End Sub

    ''' <summary>
    ''' With no values set this gives "KO: Sin datos de respuesta".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return resultado.codigoRespuesta & ": " & resultado.descripcion
    End Function
End Class
Public Class responseOperacionResultado
    Public Sub New()          'Setting default values
        MyBase.New()
    End Sub
    <SourceXMLTag("codigoRespuesta")>
    Public Property codigoRespuesta As String = "KO"

    <SourceXMLTag("descripcion")>
    Public Property descripcion As String = "Sin datos de respuesta"

End Class
