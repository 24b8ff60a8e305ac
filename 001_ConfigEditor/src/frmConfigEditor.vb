' Windows Forms editor that shows the `add` entries (key/value pairs) of a .NET XML configuration
' file in a property grid and writes edited values back into the same file. LoadConfiguration
' walks the document, records each section's XPath and category in two parallel lists, and builds
' a CustomClass with one property per entry. SaveConfiguration reuses the XPath list from the
' latest load to find each entry again and copy the grid value back. A pending-changes flag is set
' by grid edits and cleared by a successful save or a reload, and it drives the save prompts
' before closing or reloading.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml

Public Class frmConfigEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Empty until the constructor or Main assigns a path; Load skips loading when the file does
    ''' not exist.
    ''' </summary>
    Private _configFilename As String = ""
    Private _mbCambiosPendientes As Boolean
    ''' <summary>
    ''' XPath of every section found by the last LoadConfiguration; index j pairs with index j of
    ''' m_lstSeccInfoCat, so both lists are always cleared and filled together.
    ''' </summary>
    Private m_lstSeccXML2Select As New List(Of String)

    'Reagrupar las propiedades: guardar la seccion/categoria que se origina con los distintos nodos del XML para así usarlos filtrando 
    'las propiedades antes de desplegarlas
    Private m_lstSeccInfoCat As New List(Of String)

    'Para saber si el filtrado durante la edición han generado cambios pendientes de Salvar, y añadir cuadros de confirmación
    'tipo: cambios sin guardar, están perdiéndose ¿Grabar?
    Private Property m_bCambiosPendientes As Boolean
        Get
            Return _mbCambiosPendientes
        End Get
        Set(ByVal value As Boolean)
            _mbCambiosPendientes = value
        End Set
    End Property

    ''' <summary>
    ''' The setter also copies the path into txtConfigurationFile, so the text box follows every
    ''' assignment, including the constructor's default.
    ''' </summary>
    Public Overridable Property ConfigFilename As String
        Get
            Return _configFilename
        End Get
        Set(ByVal value As String)
            _configFilename = value
            txtConfigurationFile.Text = _configFilename
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'Llamada requerida por el Diseñador
        InitializeComponent()

        Dim strPath As String = Path.GetDirectoryName(Application.ExecutablePath)
        ' When the executable folder ends in "\bin", the parent folder's Web.Config is used, e.g.
        ' "C:\app\bin" (length 10, "\bin" at 6) loses its last three characters to give
        ' "C:\app\Web.Config".
        If strPath.LastIndexOf("\bin") = strPath.Length - 4 Then
            ConfigFilename = strPath.Remove(strPath.Length - 3, 3) + "Web.Config"
            Return
        End If
        ' Otherwise the first *.exe.Config that GetFiles returns from the executable folder is
        ' used; with none, the path stays empty.
        Dim configFiles As String() = Directory.GetFiles(strPath, "*.exe.Config")
        If configFiles.Length > 0 Then
            ConfigFilename = configFiles(0)
            Return
        End If
        ConfigFilename = ""
    End Sub

    <STAThread()>
    Friend Shared Sub Main(ByVal args As String())
        Dim frm As New frmConfigEditor()
        ' A command-line argument replaces the default path chosen in the constructor before the
        ' form is shown.
        If args.Length > 0 Then
            frm.ConfigFilename = args(0)
        End If
        Application.Run(frm)
    End Sub

    Private Sub ConfigEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            If File.Exists(ConfigFilename) Then
                ' The first load uses no filter, so every entry is shown; the grid is then
                ' collapsed by reusing the collapse button handler.
                ctlGridPropiedades.SelectedObject = LoadConfiguration(ConfigFilename, "")
                btnContraer_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show("Error al cargar fichero de configuración: " & ex.Message, "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ctlGridPropiedades.Focus()
    End Sub

    Private Sub Frm_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint   'GDI+
        ' Paint errors are suppressed so a drawing failure never interrupts the form.
        On Error Resume Next
        Me.SuspendLayout()

        Dim f As Control = DirectCast(sender, Control)
        Using lgBx As New LinearGradientBrush(f.ClientRectangle, Color.White, Color.LightGray, LinearGradientMode.Horizontal)

            e.Graphics.FillRectangle(lgBx, f.ClientRectangle)

        End Using

        Me.ResumeLayout()

    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

        Salvar()

    End Sub


    ''' <summary>
    ''' Returns True only when the file was written; btnClose_Click and ReloadConFiltroActual use
    ''' this to decide whether to go on, and the pending flag stays set after a failed save.
    ''' </summary>
    Public Function Salvar() As Boolean
        Dim bHecho As Boolean = False
        Try
            SaveConfiguration(ConfigFilename, DirectCast(Me.ctlGridPropiedades.SelectedObject, CustomClass))
            MessageBox.Show("Se guardaron los cambios.", "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Information)
            m_bCambiosPendientes = False
            Me.ctlGridPropiedades.Focus()
            bHecho = True
        Catch ex As Exception
            MessageBox.Show("Error al guardar cambios: " & ex.Message, "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return bHecho

    End Function

    Public Function LoadConfiguration(ByVal configurationFile As String, Optional ByVal strfFilter As String = "") As CustomClass
        Dim config As New CustomClass()
        Try
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(configurationFile)
            Dim root As XmlNode = doc.SelectSingleNode("configuration")
            ' Both lists are reset here, so each load (filtered or not) redefines which sections a
            ' later SaveConfiguration will visit.
            m_lstSeccXML2Select.Clear()
            m_lstSeccInfoCat.Clear()
            For Each conf As XmlNode In root.ChildNodes

                ' Comments and other non-element children of configuration fall through both
                ' branches and are ignored.
                If conf.Name = "configSections" Then
                    ' The XPath is absolute, so it collects sections from every sectionGroup
                    ' inside configSections, not just from the current node.
                    Dim sectionNodes = doc.SelectNodes("configuration/configSections/sectionGroup/section") 'syntaxis XPath. Select XMLNodeList
                    If sectionNodes IsNot Nothing AndAlso sectionNodes.Count <> 0 Then
                        For i As Integer = 0 To sectionNodes.Count - 1
                            Dim seccionInfo = sectionNodes(i).Attributes("name") 'Valid para appSettings, connectionStrings, etc
                            If seccionInfo IsNot Nothing Then
                                Dim sGroup = sectionNodes(i).ParentNode.Attributes("name").Value.ToString             '`configuration/configSections/sectionGroup!Attr(name)
                                Dim sNameSection = seccionInfo.Value.ToString
                                ' A section "sec" inside group "grp" is read from
                                ' "configuration/grp/sec/add" and shown under category "grp-sec".
                                m_lstSeccXML2Select.Add("configuration/" + sGroup + "/" + sNameSection + "/add") 'Guarda el acceso directo a sección
                                m_lstSeccInfoCat.Add(sGroup + "-" + sNameSection)      'Guarda la informacion de la seccion y el nombre de su categoria simultáneamente ...
                            End If
                        Next
                    End If

                ElseIf conf.NodeType = XmlNodeType.Element Then
                    'Mira si tiene hijos
                    Dim sectionNodes = doc.SelectNodes("configuration/" + conf.Name + "/add") 'syntaxis XPath. Select XMLNodeList - Obtiene la colección de nodos del conf.Name
                    ' Only top-level elements that have direct add children become categories; for
                    ' appSettings the path is "configuration/appSettings/add" and the category is
                    ' "appSettings".
                    If sectionNodes IsNot Nothing AndAlso sectionNodes.Count <> 0 Then
                        m_lstSeccXML2Select.Add("configuration/" + conf.Name + "/add")         'Esta categoria la tenemos que añadir
                        m_lstSeccInfoCat.Add(conf.Name)      'Guarda la informacion de la seccion y el nombre de su categoria simultáneamente ...
                    End If
                End If
            Next
            'Ahora recorremos la colección de secciones descubiertas para recuperar los elementos a rellenar en el objeto config

            For j As Integer = 0 To m_lstSeccXML2Select.Count - 1
                Dim settingNodes = doc.SelectNodes(m_lstSeccXML2Select(j))
                If settingNodes.Count <> 0 AndAlso settingNodes IsNot Nothing Then
                    For i As Integer = 0 To settingNodes.Count - 1
                        Dim key = settingNodes(i).Attributes("key")
                        Dim value As XmlAttribute = settingNodes(i).Attributes("value")
                        Dim description = settingNodes(i).Attributes("description")

                        ' Entries lacking either a key or a value attribute are not shown and so
                        ' are never written back.
                        If key IsNot Nothing AndAlso value IsNot Nothing Then
                            Dim KeyName = key.Value.ToString
                            Dim ValueName = value.Value.ToString
                            Dim categoria = m_lstSeccInfoCat(j)
                            Dim selectNode As String
                            'Si filtro => Olvida los que no contengan los strings del filtro
                            If strfFilter <> "" Then
                                ' The filter is a case-insensitive substring test against key,
                                ' category and value; e.g. filter "TIME" keeps key "Timeout" even
                                ' if its value and category do not match.
                                Dim fSearch = strfFilter.ToLower
                                If Not KeyName.ToLower.Contains(fSearch) AndAlso Not categoria.ToLower.Contains(fSearch) AndAlso Not ValueName.ToLower.Contains(fSearch) Then
                                    Continue For
                                End If
                            End If
                            ' The grid property name is the section path with its last "/add" swapped
                            ' for the key, e.g. "configuration/appSettings/add" and key "Timeout" give
                            ' "configuration/appSettings/Timeout". RepopulateXmlSection rebuilds
                            ' this same string to find the edited value, so both must stay in
                            ' step.
                            selectNode = m_lstSeccXML2Select(j).Remove(m_lstSeccXML2Select(j).LastIndexOf("/add")) + "/" + KeyName    ' para seleccionar la posicion,clave-valor

                            Dim _category As String = ""

                            If description IsNot Nothing Then  'Tiene su propiedad description ...
                                _category = description.Value.ToString
                            Else
                                ' With no description attribute, the value text is passed in the
                                ' description's place.
                                _category = ValueName

                            End If

                            'Establecer Tipo
                            Dim vType As Type

                            ' Only "true" or "false" in any letter case makes a Boolean property;
                            ' the raw string is still passed as the initial value either way.
                            If value.Value.ToLower = "true" OrElse value.Value.ToLower = "false" Then
                                vType = GetType(Boolean)
                            Else
                                vType = GetType(String)
                            End If
                            config.AddProperty(selectNode, KeyName, ValueName,
                                 _category, categoria, vType, False, False)

                        End If

                    Next
                End If
            Next

            doc = Nothing
        Catch ex As Exception
            Throw ex
        End Try

        Return config
    End Function

    ''' <summary>
    ''' Must follow a LoadConfiguration, since the section list it walks comes from that load;
    ''' errors propagate to Salvar, which reports them.
    ''' </summary>
    Public Sub SaveConfiguration(ByVal configurationFile As String, ByVal customClass As CustomClass)
        Try
            Dim doc As XmlDocument = New XmlDocument()
            ' The file is reread from disk, so anything the grid does not hold (comments, other
            ' attributes, filtered-out entries) is kept as it is.
            doc.Load(configurationFile)
            ' The unchanged file is first copied to the same name plus "_bak", e.g.
            ' "app.exe.Config_bak", overwriting any earlier backup.
            doc.Save(configurationFile + "_bak")
            Dim props As PropertyDescriptorCollection = customClass.GetProperties()

            For Each selectNode As String In m_lstSeccXML2Select
                RepopulateXmlSection(selectNode, doc, props)
            Next

            doc.Save(configurationFile)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub RepopulateXmlSection(ByVal selectNodesRuta As String, ByVal xmlDoc As XmlDocument, ByVal props As PropertyDescriptorCollection)

        Dim settingNodes = xmlDoc.SelectNodes(selectNodesRuta)

        For i As Integer = 0 To settingNodes.Count - 1
            If settingNodes(i).Attributes("key") Is Nothing Then
                Continue For
            End If
            ' The name is rebuilt from the node's parent and grandparent:
            ' "configuration/grp/sec/add" with key K gives "grp/sec/K", which gets the
            ' "configuration/" prefix below, while "configuration/appSettings/add" already yields
            ' "configuration/appSettings/K".
            Dim key = settingNodes(i).ParentNode.ParentNode.Name + "/" + settingNodes(i).ParentNode.Name + "/" + settingNodes(i).Attributes("key").Value
            If Not key.StartsWith("configuration/") Then
                key = "configuration/" + key
            End If
            ' Entries left out by the current filter have no grid property, so the lookup returns
            ' Nothing and their node is left untouched.
            Dim prop As CustomClass.DynamicProperty = DirectCast(props(key), CustomClass.DynamicProperty)
            If prop IsNot Nothing Then
                ' The grid value is written through ToString, so a Boolean edited in the grid is
                ' stored as "True" or "False".
                settingNodes(i).Attributes("value").Value = prop.GetValue(Nothing).ToString()
                ' The description is written only when it differs from the property name and the
                ' node already has a description attribute; no attribute is ever created.
                If prop.Description <> prop.Name AndAlso settingNodes(i).Attributes("description") IsNot Nothing Then   'Sólo si se ha informado
                    settingNodes(i).Attributes("description").Value = prop.Description
                End If
            End If
        Next
    End Sub

    Private Sub btnExpandir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpandir.Click
        ctlGridPropiedades.ExpandAllGridItems()
    End Sub

    Private Sub btnContraer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContraer.Click
        ctlGridPropiedades.CollapseAllGridItems()
    End Sub

    Private Sub ctlGridPropiedades_PropertyValueChanged(ByVal s As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles ctlGridPropiedades.PropertyValueChanged
        ' Any grid edit marks the document dirty; only a successful Salvar or a reload clears it.
        m_bCambiosPendientes = True
    End Sub

    Private Sub txtBoxFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBoxFilter.TextChanged
        ' Every keystroke in the filter box rebuilds the grid from disk, prompting first if there
        ' are unsaved edits.
        ReloadConFiltroActual()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If m_bCambiosPendientes Then
            ' Cancel, or closing the dialog, leaves the form open; Yes closes only after a
            ' successful save.
            Dim dlgResult As DialogResult = MessageBox.Show("¿Guardar cambios antes de cerrar?", "Configuración", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If dlgResult = System.Windows.Forms.DialogResult.Yes Then
                If Salvar() Then
                    Me.Close()
                End If
            ElseIf dlgResult = System.Windows.Forms.DialogResult.No Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If

    End Sub

    Private Sub btnRecargar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRecargar.Click
        ReloadConFiltroActual()
    End Sub

    Public Sub ReloadConFiltroActual()
        ' Only the Yes answer saves; No and Cancel both go on to reload and discard the edits,
        ' while a failed save stops the reload.
        If m_bCambiosPendientes AndAlso MessageBox.Show("Hay cambios pendientes que se perderán. ¿Grabarlos?", "Configuración", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            If Not Salvar() Then
                Exit Sub
            End If
        End If
        m_bCambiosPendientes = False          ' Si se ha salvado el anterior estado antes de recargar o se ha ignorado provoca la pérdida desde aquí.

        Try
            ' The grid gets a fresh CustomClass built with the current filter text, so edits not
            ' yet saved are lost from the grid.
            Me.ctlGridPropiedades.SelectedObject = LoadConfiguration(ConfigFilename, txtBoxFilter.Text)
        Catch ex As Exception
            MessageBox.Show("Error al cargar fichero de configuración: " & ex.Message, "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ctlGridPropiedades_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlGridPropiedades.Click

    End Sub
End Class
