Imports System.ComponentModel
Imports System.IO

Public Class frmConfigEditorTests
    ''' <summary>
    ''' The fixture covers several cases at once: a section declared inside a sectionGroup, one
    ''' declared at top level, appSettings entries with and without a description, one with no value
    ''' and one with no key, a section with no add children (startup), and a section that is not
    ''' declared at all (addenda). The tests below depend on this exact shape and order.
    ''' </summary>
    Private Const CONFIG_XML As String =
        "<?xml version=""1.0"" encoding=""utf-8""?>
<configuration>
  <configSections>
    <section name=""suelta"" type=""System.Configuration.AppSettingsSection"" />
    <sectionGroup name=""grupo""><section name=""opciones"" type=""System.Configuration.AppSettingsSection"" /></sectionGroup>
  </configSections>
  <appSettings>
    <add key=""TRAZAS_ACTIVAS"" value=""0"" />
    <add key=""Habilitado"" value=""TRUE"" description=""activar servicio"" />
    <add key=""SinValor"" />
    <add value=""sin clave"" />
  </appSettings>
  <startup><supportedRuntime version=""v4.0"" /></startup>
  <grupo><opciones><add key=""Modo"" value=""Real"" /></opciones></grupo>
  <addenda><add key=""Nota"" value=""uno"" /></addenda>
</configuration>"

    ''' <summary>
    ''' Each call writes to a new GUID-named file in the temp folder, ending in ".exe.config", so
    ''' tests never share a file. The files are left behind afterwards.
    ''' </summary>
    Private Shared Function WriteConfig(Optional xml As String = CONFIG_XML) As String
        Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".exe.config")
        File.WriteAllText(f, xml)
        Return f
    End Function

    ''' <summary>
    ''' Control.Find searches nested controls by name. If no grid has that name, the empty result
    ''' makes the (0) index throw IndexOutOfRangeException.
    ''' </summary>
    Private Shared Function Grid(frm As frmConfigEditor) As PropertyGrid
        Return DirectCast(frm.Controls.Find("ctlGridPropiedades", True)(0), PropertyGrid)
    End Function

    ''' <summary>
    ''' The names come back in the order GetProperties yields them, and the Assert.Equal calls
    ''' compare that order as well as the contents.
    ''' </summary>
    Private Shared Function Names(config As CustomClass) As List(Of String)
        Return config.GetProperties().Cast(Of PropertyDescriptor)().Select(Function(p) p.Name).ToList()
    End Function

    <Fact>
    Public Sub OpenedAsMainDoesGroupFilterAndSaveAnEditedValue()
        Dim f As String = WriteConfig()
        Using frm As New frmConfigEditor()
            frm.ConfigFilename = f
            frm.Show()
            Dim config = DirectCast(Grid(frm).SelectedObject, CustomClass)
            ' The declared group and its section are joined with a hyphen into the category
            ' "grupo-opciones", and that category is listed before appSettings. The two
            ' appSettings entries and the addenda entry keep their file order.
            Assert.Equal({"grupo-opciones", "appSettings", "appSettings", "addenda"}, config.GetProperties().Cast(Of PropertyDescriptor)().Select(Function(p) p.Category).ToArray())

            ' Changing the filter text reloads the grid and replaces SelectedObject. The object is
            ' therefore fetched again rather than reusing the one already held.
            frm.txtBoxFilter.Text = "modo"
            config = DirectCast(Grid(frm).SelectedObject, CustomClass)
            Assert.Equal({"configuration/grupo/opciones/Modo"}, Names(config))

            ' Only the one filtered entry is edited. The save must still leave entries hidden by
            ' the filter, such as TRAZAS_ACTIVAS, with the values they had on disk.
            config("configuration/grupo/opciones/Modo").SetValue(Nothing, "Sim")
            frm.SaveConfiguration(f, config)
        End Using
        Dim doc As New XmlDocument()
        doc.Load(f)
        Assert.Equal("Sim", doc.SelectSingleNode("configuration/grupo/opciones/add[@key='Modo']").Attributes("value").Value)
        Assert.Equal("0", doc.SelectSingleNode("configuration/appSettings/add[@key='TRAZAS_ACTIVAS']").Attributes("value").Value)
    End Sub

    <Fact>
    Public Sub LoadKeepsOnlyKeyValueEntriesOfSectionsWithAddChildrenAndTypesBooleans()
        Using frm As New frmConfigEditor()
            ' A comment is inserted as the first child of configuration. This checks that
            ' non-element nodes are passed over during the walk.
            Dim config = frm.LoadConfiguration(WriteConfig(CONFIG_XML.Replace("<configuration>", "<configuration><!-- comentario -->")))
            ' The comment and startup (no add children) are passed over, the section outside a
            ' sectionGroup is not declared as a category, and entries without key or value are skipped.
            Assert.Equal({"configuration/grupo/opciones/Modo", "configuration/appSettings/TRAZAS_ACTIVAS", "configuration/appSettings/Habilitado", "configuration/addenda/Nota"}, Names(config))
            ' "TRUE" is typed as Boolean, while "0" stays a String even though it could be read as
            ' a number.
            Assert.Equal(GetType(Boolean), config("configuration/appSettings/Habilitado").PropertyType)
            Assert.Equal(GetType(String), config("configuration/appSettings/TRAZAS_ACTIVAS").PropertyType)
            Assert.Equal("activar servicio", config("configuration/appSettings/Habilitado").Description)
            ' With no description attribute, the description falls back to the entry's value, here
            ' "0".
            Assert.Equal("0", config("configuration/appSettings/TRAZAS_ACTIVAS").Description)
        End Using
    End Sub

    ''' <summary>
    ''' The filter matches a key ("HABILITADO"), a category ("Grupo-Op" inside "grupo-opciones") and
    ''' a value ("rEAL"), all without regard to case. Text that appears only in a description
    ''' ("activar") matches nothing.
    ''' </summary>
    <Theory>
    <InlineData("HABILITADO", "configuration/appSettings/Habilitado")>
    <InlineData("Grupo-Op", "configuration/grupo/opciones/Modo")>
    <InlineData("rEAL", "configuration/grupo/opciones/Modo")>
    <InlineData("activar", "")>
    Public Sub FilterMatchesKeyCategoryOrValueIgnoringCase(filtro As String, esperado As String)
        Using frm As New frmConfigEditor()
            Dim found = Names(frm.LoadConfiguration(WriteConfig(), filtro))
            Assert.Equal(If(esperado = "", New String() {}, {esperado}), found.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SaveKeepsBackupAndWritesDescriptionOnlyWhereItExists()
        Dim f As String = WriteConfig()
        Using frm As New frmConfigEditor()
            Dim config = frm.LoadConfiguration(f)
            config("configuration/appSettings/Habilitado").SetValue(Nothing, False)
            config("configuration/addenda/Nota").SetValue(Nothing, "dos")
            ' The copy changes only the descriptions. Habilitado's element already has a
            ' description attribute, while Modo's does not. The save must update the first and
            ' must not create a new attribute on the second.
            Dim edited As New CustomClass()
            For Each p As CustomClass.DynamicProperty In config.GetProperties()
                Dim desc As String = If(p.Name.EndsWith("Habilitado"), "nuevo texto", If(p.Name.EndsWith("Modo"), "sin atributo", p.Description))
                edited.AddProperty(p.Name, p.DisplayName, p.GetValue(Nothing), desc, p.Category, p.PropertyType, False, False)
            Next
            frm.SaveConfiguration(f, edited)
        End Using
        Dim doc As New XmlDocument()
        ' The save writes the previous content to the same path plus "_bak", so the backup still
        ' holds the original "TRUE".
        doc.Load(f & "_bak")
        Assert.Equal("TRUE", doc.SelectSingleNode("configuration/appSettings/add[@key='Habilitado']").Attributes("value").Value)
        doc.Load(f)
        Dim hab = doc.SelectSingleNode("configuration/appSettings/add[@key='Habilitado']")
        ' The Boolean False set on the property is written back as the text "False".
        Assert.Equal("False", hab.Attributes("value").Value)
        Assert.Equal("nuevo texto", hab.Attributes("description").Value)
        Assert.Null(doc.SelectSingleNode("configuration/grupo/opciones/add[@key='Modo']").Attributes("description"))
        Assert.Equal("dos", doc.SelectSingleNode("configuration/addenda/add[@key='Nota']").Attributes("value").Value)
    End Sub

    <Fact>
    Public Sub FilteringWithNoFileShowsTheLoadError()
        Dim seen As String = ""
        ' The timer ticks on the UI thread, including while a modal message box runs its own loop.
        ' This lets it close the box that would otherwise block the test.
        Using frm As New frmConfigEditor(), closer As New Timer With {.Interval = 50}
            AddHandler closer.Tick,
                Sub()
                    ' ToArray takes a snapshot first, because closing a box changes
                    ' Application.OpenForms while it is being looped over. MessageBoxForm and its
                    ' private msgbox_text field belong to the WinForms implementation these tests
                    ' run on, and are reached by reflection.
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.GetType().Name = "MessageBoxForm").ToArray()
                        seen = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f))
                        f.DialogResult = DialogResult.OK
                    Next
                End Sub
            closer.Start()
            ' With an empty file name, the reload started by the filter change fails to load and
            ' reports the error in a message box.
            frm.ConfigFilename = ""
            frm.txtBoxFilter.Text = "modo"
        End Using
        ' If no box ever appears, seen stays empty and this assertion fails.
        Assert.StartsWith("Error al cargar fichero de configuración: ", seen)
    End Sub
End Class
