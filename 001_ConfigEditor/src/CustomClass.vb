' Exposes a list of properties built at run time to anything that reads components through
' TypeDescriptor, such as a property grid. AddProperty wraps each value in a nested
' DynamicProperty descriptor and appends it to one shared collection. Both GetProperties overloads
' return that same collection unfiltered. Each descriptor stores its own value, so reads and
' writes never touch the component itself. The remaining descriptor members defer to
' TypeDescriptor's default lookup, and MaxLength records the longest name or value text added so
' far.
Imports System.ComponentModel

<TypeConverterAttribute(GetType(ExpandableObjectConverter))>
Public Class CustomClass
    Inherits Component
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' Starts empty and is filled only by AddProperty; the order of addition is the order returned
    ''' and also decides the default property.
    ''' </summary>
    Private propertyCollection As PropertyDescriptorCollection

    Private _maxLength As Integer
    Public Property MaxLength() As Integer
        Get
            Return _maxLength
        End Get
        Set(ByVal value As Integer)
            ' The setter only ever grows the value, starting from 0: assigning 12 and then 5
            ' leaves 12.
            If value > _maxLength Then
                _maxLength = value
            End If
        End Set
    End Property

    Public Sub New()
        ' Create the empty property collection.
        propertyCollection = _
           New PropertyDescriptorCollection(New PropertyDescriptor() {})
    End Sub

    Public Sub AddProperty(ByVal propID As String, ByVal propName As String, ByVal propValue As Object, ByVal propDesc As String, ByVal propCat As String, ByVal propType As Type, ByVal isReadOnly As Boolean, ByVal isExpandable As Boolean)
        ' Create the new property and add it to
        ' the property collection.
        Dim newProp As New DynamicProperty(propID, propName, propValue, propDesc, propCat, propType, isReadOnly, isExpandable)
        propertyCollection.Add(newProp)

        ' Here we want to find the maximum name and value lengths
        MaxLength() = propName.Length   ' Set the maximum length
        ' Both assignments go through the grow-only setter, so MaxLength ends as the larger of the
        ' two. For example, name "Timeout" (7) and value 30000 (5 characters) leave at least 7.
        ' propValue must not be Nothing here or ToString fails.
        MaxLength() = propValue.ToString.Length   ' Set the maximum length
    End Sub

    Default Public ReadOnly Property Items(ByVal index As Integer) As DynamicProperty
        Get
            ' Throws if index is outside 0 to Count - 1.
            Return CType(propertyCollection.Item(index), DynamicProperty)
        End Get
    End Property

    Default Public ReadOnly Property Items(ByVal pid As String) As DynamicProperty
        Get
            ' The key matches the descriptor's Name, which is the propID, not propName; a key that
            ' is not found gives Nothing.
            Return CType(propertyCollection.Item(pid), DynamicProperty)
        End Get
    End Property


    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        ' Passing True skips custom type descriptors, so these lookups use plain reflection and do
        ' not call back into this class's own ICustomTypeDescriptor members.
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        ' The default property is the first one added, or Nothing while the collection is empty.
        Dim pdc As PropertyDescriptorCollection = GetAllProperties()
        If pdc.Count > 0 Then
            Return pdc.Item(0)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The attribute filter is ignored, so every added property is returned and ordinary
        ' members such as MaxLength are not listed.
        Return GetAllProperties()
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return GetAllProperties()
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' Values live in the DynamicProperty descriptors, so the owner handed back is simply this
        ' component.
        Return Me
    End Function

    Private Function GetAllProperties() As PropertyDescriptorCollection
        Return propertyCollection
    End Function

    ' Define property.
    Public Class DynamicProperty
        Inherits PropertyDescriptor

        ' Variables for storing value and description.
        Private propID As String
        Private propName As String
        Private propValue As Object
        Private propDescription As String
        Private propCategory As String
        Private propType As Type
        Private m_isReadOnly As Boolean
        Private isExpandable As Boolean
        Private m_DisplayName As String = ""

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
        End Property

        Public Sub New(ByVal pID As String, ByVal pName As String, ByVal pValue As Object, ByVal pDesc As String, ByVal pCat As String, ByVal pType As Type, ByVal [readOnly] As Boolean, ByVal expandable As Boolean)
            ' The base descriptor's Name is the ID; propName is only kept in a field and is not
            ' what the grid shows.
            MyBase.New(pID, New Attribute() {})

            ' Here we take the last part of the name for display alone
            ' so it doesn't reflect odd editing requirements
            ' BUT the underlying property name is *retained*
            Dim ss() As String
            ' With no DisplayNameAttribute the base DisplayName equals the ID, so the last
            ' slash-separated part is shown: "Network/Proxy/Port" displays as "Port", and an ID
            ' without a slash shows whole.
            ss = MyBase.DisplayName.Split("/"c)
            m_DisplayName = ss(UBound(ss))

            propID = pID
            propName = pName
            propValue = pValue
            propDescription = pDesc
            propCategory = pCat
            propType = pType
            m_isReadOnly = [readOnly]
            isExpandable = expandable
        End Sub

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As String   ' Helps in creating grouped labels in the property window
            Get
                Return propCategory
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean

            Get
                Return m_isReadOnly
            End Get

        End Property

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return Me.propType
            End Get
        End Property

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return True
        End Function

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' The component argument is ignored, so a descriptor carries exactly one value
            ' whichever object it is asked about.
            Return propValue
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            ' The value is stored as given, with no conversion to PropertyType.
            propValue = value
        End Sub

        Public Overrides Sub ResetValue(ByVal component As Object)
            ' CanResetValue is always True, so reset is always offered and clears the value to
            ' Nothing.
            propValue = Nothing
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            ' Returning False tells a property grid the value never differs from its default, so
            ' it is not shown in bold.
            Return False
        End Function

        Public Overrides ReadOnly Property Description() As String
            Get
                Return propDescription
            End Get
        End Property

    End Class

End Class
