' Settings form for an import configuration, kept in one CLS_InvertConfig_INFO object that is read
' through CLS_InvertConfig_BAL on load and written back on save. The Origin combo decides which
' fields apply: "XML" uses input and output folders and the move option, while any other origin
' needs a project id that must have a satellite with that origin's name. The automatic-process
' checkbox further enables the month, year, summary type and voucher-path controls. Valida checks
' the fields both when each field loses focus and before saving, and it reports problems in a
' message box rather than throwing.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports System.IO
Imports System.Text
Public Class xINC100010

    ''' <summary>
    ''' Holds the configuration being edited; Nothing until loaded or created in the Load handler,
    ''' and its Id is 0 until the first save returns one.
    ''' </summary>
    Dim InvertConfigInfo As CLS_InvertConfig_INFO
    Dim InvertConfigBAL As CLS_InvertConfig_BAL
    ''' <summary>
    ''' Only ever set to True in the shown code.
    ''' </summary>
    Dim guardar As Boolean = True
    ''' <summary>
    ''' Default voucher folder under the application's startup folder; the folder is created when
    ''' automatic processing is switched on.
    ''' </summary>
    Dim PathFile As String
    Dim IdProyect As Integer
    ''' <summary>
    ''' The order matters: ListYear must fill the year combo before LoadConfig sets its EditValue,
    ''' and EnableCtlAutomatic runs after the checkbox state is loaded. If nothing is stored, or
    ''' LoadConfig fails, an empty config object is created so that Save always has an object to
    ''' fill.
    ''' </summary>
    Private Sub xINC100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name
            InvertConfigBAL = New CLS_InvertConfig_BAL
            PathFile = Application.StartupPath & "\IMPORTEDDATA"
            ListYear()
            LoadConfig()
            EnableCtlAutomatic()
            If InvertConfigInfo Is Nothing Then InvertConfigInfo = New CLS_InvertConfig_INFO
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC100010_Load:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ComboBoxEditOrigin_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.SelectedValueChanged
        Try
            Dim c As DevExpress.XtraEditors.ComboBoxEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
            ' Compares the selected text exactly, so it matches only "XML" in upper case, while
            ' Valida compares case-insensitively.
            Dim sval As String = c.SelectedText
            CheckEditProcessAutomatic.Enabled = True
            If sval.Equals("XML") Then
                ButtonEditIdProyect.Enabled = False
                ButtonEditIn.Enabled = True
                ButtonEditOut.Enabled = True
                CheckEditMove.Enabled = True
                CheckEditMove.Checked = True
                ' With automatic processing on, an XML origin locks month and year and forces the
                ' move option on with the checkbox disabled.
                If CheckEditProcessAutomatic.Checked Then
                    RadioGroupMonth.Enabled = False
                    ComboBoxEditYear.Enabled = False
                    CheckEditMove.Enabled = False
                    CheckEditMove.Checked = True
                End If
            Else
                ' For non-XML origins, month and year become editable again when automatic
                ' processing is on. Moving files does not apply, so the move checkbox is cleared
                ' and disabled.
                If CheckEditProcessAutomatic.Checked Then
                    RadioGroupMonth.Enabled = True
                    ComboBoxEditYear.Enabled = True
                    CheckEditMove.Checked = True
                End If
                ButtonEditIdProyect.Enabled = True
                ButtonEditIn.Enabled = False
                CheckEditMove.Enabled = False
                ButtonEditOut.Enabled = False
                CheckEditMove.Checked = False
                CheckEditMove.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditOrigin_SelectedValueChanged:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            Dim c As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim fbd = New FolderBrowserDialog
            If fbd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then c.Text = fbd.SelectedPath
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub ButtonEditOut_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditOut.ButtonClick
        Try
            Dim c As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim fbd = New FolderBrowserDialog
            If fbd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then c.Text = fbd.SelectedPath
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub ButtonEditPathComprobante_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditPathComprobante.ButtonClick
        Try
            Dim c As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim fbd = New FolderBrowserDialog
            If fbd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then c.Text = fbd.SelectedPath
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditPathComprobante_ButtonClick:{0}", ex.Message))
        End Try
    End Sub
    Private Sub ButtonEditIdProyect_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIdProyect.ButtonClick
        ' The flag is cleared while the search dialog is open and restored in Finally, so a
        ' repeated click cannot open a second dialog.
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Me.Cursor = Cursors.WaitCursor
                Using frmChkNetSearch As New Chk_Net.Forms.xCNC120011
                    With frmChkNetSearch
                        Select Case .ShowDialog
                            Case Windows.Forms.DialogResult.OK
                                If .ProjectInfo IsNot Nothing Then
                                    ' Only an OK result that returns a project fills the field; a
                                    ' cancel leaves the previous id in place.
                                    ButtonEditIdProyect.Text = .ProjectInfo.Id
                                End If
                        End Select
                    End With
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("ButtonEditIdProyect_ButtonClick: {0}", ex.Message))
            Finally
                SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub


    Private Sub CheckEditMove_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditMove.CheckedChanged
        Try
            Dim c As DevExpress.XtraEditors.CheckEdit = CType(sender, DevExpress.XtraEditors.CheckEdit)

            ' The output folder is editable only while moving files is checked.
            If c.Checked = False Then
                ButtonEditOut.Enabled = False
            Else
                ButtonEditOut.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub CheckEditProcessAutomatic_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditProcessAutomatic.CheckedChanged
        Try
            Dim c As DevExpress.XtraEditors.CheckEdit = CType(sender, DevExpress.XtraEditors.CheckEdit)
            ' Turning automatic processing off disables all of its controls and frees the move
            ' checkbox again.
            If c.Checked = False Then
                ButtonEditPathComprobante.Enabled = False
                RadioGroupMonth.Enabled = False
                ComboBoxEditYear.Enabled = False
                RadioGroupTypeSummary.Enabled = False
                CheckEditMove.Enabled = True
            Else
                ' When automatic processing is on, non-XML origins choose a month and year; XML
                ' origins must move files instead.
                If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                    RadioGroupMonth.Enabled = True
                    ComboBoxEditYear.Enabled = True
                Else
                    CheckEditMove.Checked = True
                    CheckEditMove.Enabled = False
                End If
                ' Ensures the default voucher folder exists before it can be picked or saved.
                If Not IO.Directory.Exists(PathFile) Then
                    IO.Directory.CreateDirectory(PathFile)
                End If

                ButtonEditPathComprobante.Enabled = True
                RadioGroupTypeSummary.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("CheckEditProcessAutomatic_CheckedChanged:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemSave_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemSave.ItemClick
        Try
            ' Valida is called without a folder kind, so the XML branch checks every relevant
            ' folder. Nothing is saved if any check fails.
            If Valida(ComboBoxEditOrigin.Text) Then
                InvertConfigInfo.ProcessAutomatic = CheckEditProcessAutomatic.Checked

                If CheckEditProcessAutomatic.Checked Then
                    ' If the selected month item has value 1, the current month is stored;
                    ' otherwise that item's own value is stored.
                    InvertConfigInfo.processMonth = If(RadioGroupMonth.Properties.Items(RadioGroupMonth.SelectedIndex).Value = 1, Now.Month, RadioGroupMonth.Properties.Items(RadioGroupMonth.SelectedIndex).Value)
                    ' Either branch stores the selected year: for a selected year Y, the
                    ' expression gives Now.Year - (Now.Year - Y) = Y.
                    InvertConfigInfo.ProcessYear = If(ComboBoxEditYear.Text = Now.Year, ComboBoxEditYear.Text, Now.Year - (Now.Year - ComboBoxEditYear.Text))
                    InvertConfigInfo.ComprobantePath = ButtonEditPathComprobante.Text
                    InvertConfigInfo.ProcessAutomatic = CheckEditProcessAutomatic.Checked
                    ' Stores the option's Description text; LoadConfig maps "Resumen" back to
                    ' index 0 and any other text to index 1.
                    InvertConfigInfo.TypeSummary = RadioGroupTypeSummary.Properties.Items.Item(RadioGroupTypeSummary.SelectedIndex).Description
                Else
                    ' Without automatic processing, a config that was never saved gets empty
                    ' voucher fields and the current year; a saved one keeps its earlier values.
                    If InvertConfigInfo.Id = 0 Then
                        InvertConfigInfo.ComprobantePath = ""
                        InvertConfigInfo.TypeSummary = ""
                        InvertConfigInfo.ProcessYear = Now.Year
                    End If
                End If

                If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                    ' The project text is numeric at this point, because Valida has already
                    ' converted it with Convert.ToInt32 for non-XML origins.
                    InvertConfigInfo.IdProject = ButtonEditIdProyect.Text
                    ' Non-XML origins never move files, so MoveFile is saved as False.
                    CheckEditMove.Checked = False
                End If

                With InvertConfigInfo
                    .Origin = ComboBoxEditOrigin.Text
                    .TypeImport = ComboBoxEditTypeImport.Text
                    .MoveFile = CheckEditMove.Checked
                    .InputPath = ButtonEditIn.Text
                    .OutputPath = ButtonEditOut.Text
                    .IdProyectoEspirit = ButtonEditIdEspirit.Text
                End With
                ' The Id returned by Save is kept, so later saves from this form carry it and the
                ' Id = 0 check above no longer applies.
                InvertConfigInfo.Id = InvertConfigBAL.Save(InvertConfigInfo)
                MessageBox.Show("Registro con éxito", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch x As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", x.Message))
        End Try
    End Sub
    Public Sub LoadConfig()
        Try
            ' Returns Nothing when no configuration is stored, which leads to the defaults branch
            ' below.
            InvertConfigInfo = InvertConfigBAL.GetConfig()
            If InvertConfigInfo IsNot Nothing Then
                ComboBoxEditOrigin.SelectedText = InvertConfigInfo.Origin
                ComboBoxEditTypeImport.SelectedText = InvertConfigInfo.TypeImport
                ComboBoxEditYear.EditValue = InvertConfigInfo.ProcessYear
                ' A stored month of 0 selects option 0; any other non-empty value selects option
                ' 1.
                RadioGroupMonth.SelectedIndex = If(Not String.IsNullOrEmpty(InvertConfigInfo.processMonth), If(InvertConfigInfo.processMonth = 0, 0, 1), 0)
                RadioGroupTypeSummary.SelectedIndex = If(Not String.IsNullOrEmpty(InvertConfigInfo.TypeSummary), If(InvertConfigInfo.TypeSummary = "Resumen", 0, 1), 0)
                ' An empty stored voucher path falls back to the default folder under the startup
                ' path.
                ButtonEditPathComprobante.Text = If(String.IsNullOrEmpty(InvertConfigInfo.ComprobantePath), PathFile, InvertConfigInfo.ComprobantePath)
                CheckEditProcessAutomatic.Checked = InvertConfigInfo.ProcessAutomatic
                ButtonEditIdEspirit.Text = InvertConfigInfo.IdProyectoEspirit

                ' A project id of 0 or less leaves the field as it is.
                If InvertConfigInfo.IdProject > 0 Then
                    ButtonEditIdProyect.Text = If(String.IsNullOrEmpty(InvertConfigInfo.IdProject), "Ingrese un proyecto", InvertConfigInfo.IdProject)
                End If

                ButtonEditIn.Text = InvertConfigInfo.InputPath
                ButtonEditOut.Text = InvertConfigInfo.OutputPath

                ' Same XML / non-XML enabling as the Origin handler, but based on the stored
                ' Origin value.
                If InvertConfigInfo.Origin.Equals("XML") Then
                    ButtonEditIdProyect.Enabled = False
                    ButtonEditIn.Enabled = True
                    ButtonEditOut.Enabled = True
                    CheckEditMove.Enabled = True
                Else
                    ButtonEditIdProyect.Enabled = True
                    ButtonEditIn.Enabled = False
                    ButtonEditOut.Enabled = False
                    CheckEditMove.Enabled = False
                End If
                CheckEditMove.Checked = InvertConfigInfo.MoveFile
                ' Runs after the origin branch, so the output folder's enabled state follows the
                ' stored MoveFile flag for every origin.
                ButtonEditOut.Enabled = InvertConfigInfo.MoveFile
                EnableCtlAutomatic()
            Else
                ' Defaults for a first run. Automatic processing starts off and disabled, and the
                ' placeholder text is the value that Valida rejects as "no project".
                ButtonEditIdProyect.Text = "Ingrese un proyecto"
                ComboBoxEditTypeImport.SelectedIndex = 0
                CheckEditMove.Checked = True
                CheckEditProcessAutomatic.Checked = False
                CheckEditProcessAutomatic.Enabled = False
                ComboBoxEditYear.EditValue = Now.Year
                RadioGroupMonth.SelectedIndex = 0

                ButtonEditPathComprobante.Text = PathFile
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("LoadConfig:{0}", ex.Message))
        End Try

    End Sub
    ''' <summary>
    ''' Applies the automatic-process enabling rules from the current checkbox and origin text. It
    ''' matches the checkbox handler, except that it does not touch the move option or create the
    ''' folder.
    ''' </summary>
    Sub EnableCtlAutomatic()
        If Not CheckEditProcessAutomatic.Checked Then
            ButtonEditPathComprobante.Enabled = False
            RadioGroupMonth.Enabled = False
            ComboBoxEditYear.Enabled = False
            RadioGroupTypeSummary.Enabled = False
        Else
            If Me.ComboBoxEditOrigin.Text.Equals("XML") Then
                RadioGroupMonth.Enabled = False
                ComboBoxEditYear.Enabled = False
            Else
                RadioGroupMonth.Enabled = True
                ComboBoxEditYear.Enabled = True
            End If
            ButtonEditPathComprobante.Enabled = True
            RadioGroupTypeSummary.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Returns True or False as an Object and shows a message box for the first failed check.
    ''' TipoDir selects which folder field to check: "entrada", "salida" or "Ruta De comprobante".
    ''' </summary>
    Function Valida(tipo As String,
                            Optional obligatorio As Boolean = False,
                            Optional TipoDir As String = "") As Object
        Dim val As String
        Try
            If String.IsNullOrEmpty(tipo) Then Throw New Exception("El Tipo Origen no debe estar vacio.")
            Select Case tipo.ToUpper()
                Case "XML"
                    Dim salida As StringBuilder = New StringBuilder()
                    If String.IsNullOrEmpty(TipoDir) Then
                        TipoDir = " entrada o salida"
                    End If
                    salida.AppendFormat("La ruta de {0} no existe.", TipoDir)
                    ' Only these three exact TipoDir values set val. With no TipoDir, or with an
                    ' empty chosen field, val stays empty and the full check below runs instead.
                    If TipoDir = "entrada" Then val = ButtonEditIn.Text
                    If TipoDir = "salida" Then val = ButtonEditOut.Text
                    If TipoDir = "Ruta De comprobante" Then val = ButtonEditPathComprobante.Text
                    ' The full check tests the input folder, then the voucher folder when
                    ' automatic processing is on, then the output folder when moving is on. Dir
                    ' returns "" when a folder is not found.
                    If (String.IsNullOrEmpty(val) Or String.IsNullOrWhiteSpace(val)) Then
                        If (String.IsNullOrEmpty(ButtonEditIn.Text) Or String.IsNullOrWhiteSpace(ButtonEditIn.Text)) Then Throw New Exception("La ruta de entrada esta vacia.")
                        If Dir(ButtonEditIn.Text, FileAttribute.Directory) = "" Then Throw New Exception("La ruta de entrada esta no existe.")
                        If CheckEditProcessAutomatic.Checked Then
                            ButtonEditPathComprobante.Enabled = True
                            If (String.IsNullOrEmpty(ButtonEditPathComprobante.Text) Or String.IsNullOrWhiteSpace(ButtonEditPathComprobante.Text)) Then Throw New Exception("La ruta de comprobante esta vacia.")
                            If Dir(ButtonEditPathComprobante.Text, FileAttribute.Directory) = "" Then Throw New Exception("La ruta de comprobante esta no existe.")
                        End If
                        If CheckEditMove.Checked Then
                            ButtonEditOut.Enabled = True
                            If (String.IsNullOrEmpty(ButtonEditOut.Text) Or String.IsNullOrWhiteSpace(ButtonEditOut.Text)) Then Throw New Exception("La ruta de salida esta vacia.")
                            If Dir(ButtonEditOut.Text, FileAttribute.Directory) = "" Then Throw New Exception("La ruta de salida no existe.")
                        End If
                    Else

                        ' The chosen field is not empty, so only that one folder is checked for
                        ' existence.
                        If Dir(val, FileAttribute.Directory) = "" Then Throw New Exception(salida.ToString())
                    End If
                Case Else
                    ' Both an empty field and the placeholder text count as no project.
                    If String.IsNullOrEmpty(ButtonEditIdProyect.Text) OrElse ButtonEditIdProyect.Text = "Ingrese un proyecto" Then
                        Throw New Exception(" Ingrese un Proyecto.")
                    Else
                        Dim Satelites = New CLS_gMaestra_BAL
                        Dim DTS As DataTable
                        Dim encontrado = False
                        ' A non-numeric id makes Convert.ToInt32 throw, which is caught below and
                        ' reported as a failed check.
                        DTS = Satelites.Satelites(Convert.ToInt32(ButtonEditIdProyect.Text))
                        For Each row In DTS.Rows
                            ' The origin name must equal one of the project's SATELITE values,
                            ' ignoring case; the loop stops at the first match.
                            If row("SATELITE").ToString.ToUpper = tipo.ToUpper Then
                                encontrado = True
                                Exit For
                            Else
                                encontrado = False
                            End If
                        Next
                        If encontrado = False Then Throw New Exception(tipo + " No se encuentra instalado en el proyecto.")
                        guardar = True
                    End If
            End Select
            Return True
        Catch x As Exception
            MessageBox.Show(String.Format("valida:{0}", x.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function

    Public Sub ListYear()
        Try
            ' Adds the current year followed by the five previous years, newest first, so index 0
            ' is always the current year.
            For i = 0 To 5
                ComboBoxEditYear.Properties.Items.Add(Now.Year - i)
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditOrigin_Properties_Leave(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.Properties.Leave
    End Sub

    ''' <summary>
    ''' The focus-leave checks only show messages; their result is ignored and focus is not held.
    ''' </summary>
    Private Sub ButtonEditIdProyect_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIdProyect.Properties.Leave
        Valida(ComboBoxEditOrigin.Text)
    End Sub
    Private Sub ButtonEditIn_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIn.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, , "entrada")
    End Sub
    Private Sub ButtonEditOut_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditOut.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, , "salida")
    End Sub
    Private Sub ButtonEditPathComprobante_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditPathComprobante.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, , "Ruta De comprobante")
    End Sub

    Private Sub ButtonEditIdEspirit_DoubleClick(sender As Object, e As EventArgs) Handles ButtonEditIdEspirit.DoubleClick
        ' Same guarded search dialog as the project button, but it fills the other id field, which
        ' is saved as IdProyectoEspirit.
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Me.Cursor = Cursors.WaitCursor
                Using frmChkNetSearch As New Chk_Net.Forms.xCNC120011
                    With frmChkNetSearch
                        Select Case .ShowDialog
                            Case Windows.Forms.DialogResult.OK
                                If .ProjectInfo IsNot Nothing Then
                                    ButtonEditIdEspirit.Text = .ProjectInfo.Id
                                End If
                        End Select
                    End With
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("ButtonEditIdProyect_ButtonClick: {0}", ex.Message))
            Finally
                SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub ComboBoxEditYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditYear.SelectedIndexChanged
        ' Index 0 is the current year, per ListYear. Only then is the "Mes actual" option enabled
        ' and index 1 selected; older years disable that option and select index 0.
        If ComboBoxEditYear.SelectedIndex = 0 Then
            RadioGroupMonth.Properties.Items.First(Function(x) x.Description = "Mes actual").Enabled = True
            RadioGroupMonth.SelectedIndex = 1
        Else
            RadioGroupMonth.Properties.Items.First(Function(x) x.Description = "Mes actual").Enabled = False
            RadioGroupMonth.SelectedIndex = 0
        End If
    End Sub
End Class
