Imports System.IO
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.EntityObjects
Imports Xunit

''' <summary>One test a job of the screen, then the rules that they rest on.</summary>
Public Class xINC100010Tests
    ''' <summary>
    ''' Two projects with ids 1 and 2, and two satellite rows naming AUDITANET and GUARDATA; the
    ''' tests below expect AUDITANET to accept project 1 and refuse project 2 as not installed.
    ''' </summary>
    Private Const Proyectos = "INSERT INTO Proyecto VALUES (1, 'Uno'), (2, 'Dos');
                               INSERT INTO ProyectoSatelite VALUES (1, 'AUDITANET'), (2, 'GUARDATA');"

    <Fact>
    Public Sub Start_ShowsTheScreen()
        ' Without SQL the screen starts on an empty database in a fresh temporary folder, which is
        ' also the current directory until Dispose restores it.
        Using p As New Pantalla
            Dim f = p.Open()
            Assert.Equal("General", f.RibbonControl.TabPages(0).Text)
            ' The ribbon and status bar hold exactly three items between them, one with no text;
            ' sorting makes the check ignore their order.
            Assert.Equal({"", "Guardar", "xINC100010"}, p.Barras().Select(Function(item) item.Text).OrderBy(Function(text) text))
            Assert.Equal("Configuración Espirit", f.GroupControl1.Text)
            Assert.Equal("Configuración Automática", f.LayoutControlGroup2.Text)
            ' An empty Messages list proves that no message box came up while the screen started.
            Assert.Empty(p.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OpenWithNothingSaved_ShowsTheDefaults()
        Using p As New Pantalla
            Dim f = p.Open()
            ' The year list holds the current year and the five years before it, newest first,
            ' stored as integers, so both sides are compared as Object.
            Assert.Equal(Enumerable.Range(0, 6).Select(Function(i) CObj(Now.Year - i)), f.ComboBoxEditYear.Properties.Items.Cast(Of Object)())
            Assert.Equal("Ingrese un proyecto", f.ButtonEditIdProyect.Text)
            Assert.Equal("DETALLE", f.ComboBoxEditTypeImport.Text)
            Assert.True(f.CheckEditMove.Checked)
            ' Or joins both flags, so this fails if the automatic box is either checked or
            ' enabled.
            Assert.False(f.CheckEditProcessAutomatic.Checked Or f.CheckEditProcessAutomatic.Enabled)
            Assert.Equal(0, f.RadioGroupMonth.SelectedIndex)
            Assert.Equal(Now.Year, f.ComboBoxEditYear.EditValue)
            ' With nothing saved, the voucher folder defaults to IMPORTEDDATA under the start-up
            ' path, not under the temporary folder.
            Assert.Equal(Application.StartupPath & "\IMPORTEDDATA", f.ButtonEditPathComprobante.Text)
            Assert.Empty(p.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OpenWithASavedConfiguration_ShowsWhatWasSaved()
        Using p As New Pantalla
            ' The configuration is saved through the business layer before the screen opens, so
            ' the screen has to load it on start.
            Call New CLS_InvertConfig_BAL().Save(New CLS_InvertConfig_INFO With {
                .Origin = "XML", .TypeImport = "CATALOGOS SAT", .MoveFile = True, .InputPath = p.Folder, .OutputPath = p.Folder,
                .ProcessYear = Now.Year - 2, .ComprobantePath = p.Folder, .TypeSummary = "Detalle", .IdProyectoEspirit = "7"})
            Dim f = p.Open()
            Assert.Equal({"XML", "CATALOGOS SAT", p.Folder, p.Folder, p.Folder, "7"},
                         {f.ComboBoxEditOrigin.Text, f.ComboBoxEditTypeImport.Text, f.ButtonEditIn.Text, f.ButtonEditOut.Text, f.ButtonEditPathComprobante.Text, f.ButtonEditIdEspirit.Text})
            Assert.Equal({True, False}, {f.CheckEditMove.Checked, f.CheckEditProcessAutomatic.Checked})
            ' The summary saved as "Detalle" comes back as radio index 1, and the month as index
            ' 0.
            Assert.Equal({0, 1}, {f.RadioGroupMonth.SelectedIndex, f.RadioGroupTypeSummary.SelectedIndex})
            Assert.Equal(Now.Year - 2, f.ComboBoxEditYear.EditValue)
            ' With XML and automatic off, the project field and the automatic-only fields are
            ' disabled and only the two folder fields are enabled.
            Assert.Equal({False, True, True, False, False, False}, {f.ButtonEditIdProyect.Enabled, f.ButtonEditIn.Enabled, f.ButtonEditOut.Enabled,
                                                                   f.ComboBoxEditYear.Enabled, f.RadioGroupMonth.Enabled, f.ButtonEditPathComprobante.Enabled})
            Assert.Empty(p.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ChooseTheOrigin_EnablesItsFields()
        Using p As New Pantalla
            Dim f = p.Open()
            ' Pick sets the index of the inner ComboBox, so the screen's change handlers run as
            ' they would for a user.
            Pantalla.Pick(f.ComboBoxEditOrigin, "XML")
            Assert.Equal({True, True, True, False, True}, {f.ButtonEditIn.Enabled, f.ButtonEditOut.Enabled, f.CheckEditMove.Enabled,
                                                           f.ButtonEditIdProyect.Enabled, f.CheckEditProcessAutomatic.Enabled})
            Assert.True(f.CheckEditMove.Checked)
            Pantalla.Pick(f.ComboBoxEditOrigin, "AUDITANET")
            Assert.Equal({False, False, False, True, True}, {f.ButtonEditIn.Enabled, f.ButtonEditOut.Enabled, f.CheckEditMove.Enabled,
                                                             f.ButtonEditIdProyect.Enabled, f.CheckEditProcessAutomatic.Enabled})
            ' Switching to AUDITANET both disables Move and clears it.
            Assert.False(f.CheckEditMove.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub PickAFolder_PutsTheChosenFolderInTheField()
        Using p As New Pantalla
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "XML")
            ' With XML and automatic on, all three folder fields can be pressed.
            f.CheckEditProcessAutomatic.Checked = True
            For Each field In {f.ButtonEditIn, f.ButtonEditOut, f.ButtonEditPathComprobante}
                field.Text = "antes"
                ' The timer hands the folder dialog to this answer while Press is still waiting,
                ' so cancelling it must leave the "antes" text in place.
                p.Answers.Enqueue(Sub(d) d.CancelButton.PerformClick())
                Pantalla.Press(field)
                Assert.Equal("antes", field.Text)
                ' The second answer selects the first node of the dialog's tree and accepts; the
                ' assertion expects that node to be the desktop folder.
                p.Answers.Enqueue(Sub(d)
                                      Dim tree = Pantalla.Controles(d).OfType(Of TreeView)().Single()
                                      tree.SelectedNode = tree.Nodes(0)
                                      d.AcceptButton.PerformClick()
                                  End Sub)
                Pantalla.Press(field)
                Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), field.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PickTheProject_PutsItsIdInTheField()
        Using p As New Pantalla(Proyectos)
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "AUDITANET")
            Dim listed = 0
            ' The answer runs inside the modal search dialog, so listed is set before Press
            ' returns; row 1 is the second of the two projects.
            p.Answers.Enqueue(Sub(d) listed = Pantalla.Choose(d, 1))
            Pantalla.Press(f.ButtonEditIdProyect)
            Assert.Equal(2, listed)
            Assert.Equal("2", f.ButtonEditIdProyect.Text)
            ' Cancelling the search keeps the id chosen before.
            p.Answers.Enqueue(Sub(d) d.CancelButton.PerformClick())
            Pantalla.Press(f.ButtonEditIdProyect)
            Assert.Equal("2", f.ButtonEditIdProyect.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PickTheEspiritProject_PutsItsIdInTheField()
        Using p As New Pantalla(Proyectos)
            Dim f = p.Open()
            ' The Espirit field opens the same search on a double-click rather than a button; row
            ' 0 gives id "1".
            p.Answers.Enqueue(Sub(d) Pantalla.Choose(d, 0))
            Pantalla.DoubleClick(f.ButtonEditIdEspirit)
            Assert.Equal("1", f.ButtonEditIdEspirit.Text)
            p.Answers.Enqueue(Sub(d) d.CancelButton.PerformClick())
            Pantalla.DoubleClick(f.ButtonEditIdEspirit)
            Assert.Equal("1", f.ButtonEditIdEspirit.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ToggleMoveXml_EnablesTheOutputFolderWhileChecked()
        Using p As New Pantalla
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "XML")
            f.CheckEditMove.Checked = False
            Assert.False(f.ButtonEditOut.Enabled)
            f.CheckEditMove.Checked = True
            Assert.True(f.ButtonEditOut.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ToggleAutomaticImport_EnablesItsFieldsAndCreatesTheVoucherFolder()
        Using p As New Pantalla
            Dim f = p.Open()
            ' The default voucher folder is removed first so the later check proves that turning
            ' automatic on creates it.
            If Directory.Exists(f.ButtonEditPathComprobante.Text) Then Directory.Delete(f.ButtonEditPathComprobante.Text)
            Pantalla.Pick(f.ComboBoxEditOrigin, "AUDITANET")
            f.CheckEditProcessAutomatic.Checked = True
            Assert.Equal({True, True, True, True}, {f.ComboBoxEditYear.Enabled, f.RadioGroupMonth.Enabled, f.RadioGroupTypeSummary.Enabled, f.ButtonEditPathComprobante.Enabled})
            Assert.True(Directory.Exists(f.ButtonEditPathComprobante.Text))
            ' Going to XML and toggling automatic off and on applies the XML rules: year and month
            ' stay disabled, and Move is forced on and locked.
            Pantalla.Pick(f.ComboBoxEditOrigin, "XML")
            f.CheckEditProcessAutomatic.Checked = False
            f.CheckEditProcessAutomatic.Checked = True
            Assert.Equal({False, False, True, True}, {f.ComboBoxEditYear.Enabled, f.RadioGroupMonth.Enabled, f.RadioGroupTypeSummary.Enabled, f.ButtonEditPathComprobante.Enabled})
            Assert.Equal({True, False}, {f.CheckEditMove.Checked, f.CheckEditMove.Enabled})
            ' Turning automatic off disables the summary, voucher and year fields and unlocks Move
            ' again.
            f.CheckEditProcessAutomatic.Checked = False
            Assert.Equal({False, False, False, True}, {f.RadioGroupTypeSummary.Enabled, f.ButtonEditPathComprobante.Enabled, f.ComboBoxEditYear.Enabled, f.CheckEditMove.Enabled})
        End Using
    End Sub

    <Fact>
    Public Sub ChooseTheYear_OffersTheCurrentMonthOnlyForThisYear()
        Using p As New Pantalla
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "AUDITANET")
            f.CheckEditProcessAutomatic.Checked = True
            ' Item 1 of the month group stands for the current month, which is offered and
            ' selected only when the current year is chosen.
            Dim mesActual = f.RadioGroupMonth.Properties.Items(1)
            Pantalla.Pick(f.ComboBoxEditYear, CStr(Now.Year - 1))
            Assert.Equal((False, 0), (mesActual.Enabled, f.RadioGroupMonth.SelectedIndex))
            Pantalla.Pick(f.ComboBoxEditYear, CStr(Now.Year))
            Assert.Equal((True, 1), (mesActual.Enabled, f.RadioGroupMonth.SelectedIndex))
            ' Pressing the year editor's button empties the year (index -1), and the month falls
            ' back to index 0 with the current-month item disabled.
            Pantalla.Press(f.ComboBoxEditYear)
            Assert.Equal((False, 0, -1), (mesActual.Enabled, f.RadioGroupMonth.SelectedIndex, f.ComboBoxEditYear.SelectedIndex))
        End Using
    End Sub

    <Fact>
    Public Sub LeaveAField_ChecksIt()
        Using p As New Pantalla(Proyectos)
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "XML")
            f.ButtonEditIn.Text = Path.Combine(p.Folder, "no existe")
            ' Leave focuses one field and then the other, pumping messages each time, so the
            ' screen's leave check on the first field runs.
            Pantalla.Leave(f.ButtonEditIn, f.ButtonEditOut)
            Assert.Equal({"valida:La ruta de entrada no existe."}, p.Messages)
            Pantalla.Pick(f.ComboBoxEditOrigin, "AUDITANET")
            f.ButtonEditIdProyect.Text = "1"
            ' Project 1 passes silently; only project 2 adds the not-installed message.
            Pantalla.Leave(f.ButtonEditIdProyect, f.ButtonEditIdEspirit)
            f.ButtonEditIdProyect.Text = "2"
            Pantalla.Leave(f.ButtonEditIdProyect, f.ButtonEditIdEspirit)
            Assert.Equal({"valida:La ruta de entrada no existe.", "valida:AUDITANET No se encuentra instalado en el proyecto."}, p.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Save_StoresTheConfigurationAndTheNextStartShowsIt()
        Using p As New Pantalla(Proyectos)
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "AUDITANET")
            f.ButtonEditIdProyect.Text = "1"
            f.CheckEditProcessAutomatic.Checked = True
            ' Guardar clicks the ribbon item; the confirmation box it raises is logged and closed
            ' by the timer.
            p.Guardar()
            Dim saved = New CLS_InvertConfig_BAL().GetConfig()
            ' The id typed as text "1" is stored as the number 1, and Move is stored off for
            ' AUDITANET.
            Assert.Equal(("AUDITANET", 1, "DETALLE", False), (saved.Origin, saved.IdProject, saved.TypeImport, saved.MoveFile))
            ' With automatic on and nothing else chosen, the saved values are month index 0, the
            ' current year, summary "Resumen" and the voucher folder shown on screen.
            Assert.Equal((True, 0, Now.Year, "Resumen", f.ButtonEditPathComprobante.Text), (saved.ProcessAutomatic, saved.processMonth, saved.ProcessYear, saved.TypeSummary, saved.ComprobantePath))
            f.ButtonEditIdEspirit.Text = "9"
            ' Saving twice replaces the row instead of adding one, so the table still holds a
            ' single row.
            p.Guardar()
            Assert.Equal({"Registro con éxito", "Registro con éxito"}, p.Messages)
            Assert.Equal(1, InvertNominaCore.DataAccess.Consulta("SELECT * FROM InvertConfig").Rows.Count)
            f.Close()
            ' A new screen on the same database shows everything saved, including the Espirit id
            ' added by the second save.
            f = p.Open()
            Assert.Equal(("AUDITANET", "1", "9", True, 0), (f.ComboBoxEditOrigin.Text, f.ButtonEditIdProyect.Text, f.ButtonEditIdEspirit.Text, f.CheckEditProcessAutomatic.Checked, f.RadioGroupMonth.SelectedIndex))
        End Using
    End Sub

    <Fact>
    Public Sub SaveXmlWithExistingFolders_StoresThem()
        Using p As New Pantalla
            Dim f = p.Open()
            Pantalla.Pick(f.ComboBoxEditOrigin, "XML")
            f.ButtonEditIn.Text = p.Folder
            f.ButtonEditOut.Text = p.Folder
            p.Guardar()
            Dim saved = New CLS_InvertConfig_BAL().GetConfig()
            ' For XML, Move stays checked by default and the project is stored as 0 because none
            ' was given.
            Assert.Equal(("XML", p.Folder, p.Folder, True, 0), (saved.Origin, saved.InputPath, saved.OutputPath, saved.MoveFile, saved.IdProject))
            Assert.Equal({"Registro con éxito"}, p.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' Each row gives the origin to pick (empty picks none), the project text, a name for the input
    ''' folder under the temporary folder (empty leaves the field alone) and the expected start of
    ''' the message; "." points at the temporary folder itself, which exists, so the check moves on
    ''' to the output folder.
    ''' </summary>
    <Theory>
    <InlineData("", "1", "", "valida:El Tipo Origen no debe estar vacio.")>
    <InlineData("AUDITANET", "Ingrese un proyecto", "", "valida: Ingrese un Proyecto.")>
    <InlineData("AUDITANET", "2", "", "valida:AUDITANET No se encuentra instalado en el proyecto.")>
    <InlineData("AUDITANET", "uno", "", "valida:")>
    <InlineData("XML", "", "", "valida:La ruta de entrada esta vacia.")>
    <InlineData("XML", "", "no existe", "valida:La ruta de entrada esta no existe.")>
    <InlineData("XML", "", ".", "valida:La ruta de salida esta vacia.")>
    Public Sub SaveInvalidInput_ShowsWhyAndStoresNothing(origin As String, project As String, input As String, message As String)
        Using p As New Pantalla(Proyectos)
            Dim f = p.Open()
            If origin <> "" Then Pantalla.Pick(f.ComboBoxEditOrigin, origin)
            f.ButtonEditIdProyect.Text = project
            If input <> "" Then f.ButtonEditIn.Text = Path.Combine(p.Folder, input)
            p.Guardar()
            ' Exactly one message box must appear; StartsWith lets the text carry more after the
            ' expected part, so "valida:" alone accepts any validation message for a non-numeric
            ' project.
            Assert.StartsWith(message, Assert.Single(p.Messages))
            ' GetConfig returns Nothing when no configuration row was ever stored.
            Assert.Null(New CLS_InvertConfig_BAL().GetConfig())
        End Using
    End Sub
End Class
