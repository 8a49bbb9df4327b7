' Shows the stock number of the active Inventor document, lets the user change it, and writes it
' back on Apply. On load it fills the labels and text box from the document's design tracking
' properties, binds MatCodesTbl to the grid, and fills the material, code and thickness boxes from
' PartInfo. The Update button filters the grid by those boxes, and double-clicking a row copies
' its code into the text box. Apply writes the code to the part, or to each qualifying part
' occurrence of an assembly, and fills a blank Comments property with the part thickness.
Imports Inventor

Partial Public Class frmmProperties

    Private m_ActiveDoc As Document
    Private m_AssemblyDocument As AssemblyDocument
    Private m_IsAssembly As Boolean
    ''' <summary>
    ''' Shared by ApplyChanges and processAllSubOcc; each edit assigns it before starting, and the
    ''' catch blocks abort whatever it holds.
    ''' </summary>
    Dim trans As Inventor.Transaction = Nothing
    ''' <summary>
    ''' Stock number read at load; Cancel puts it back into the text box.
    ''' </summary>
    Dim m_OriginalMatCode As String
    Dim ApplyingChanges As Boolean = False

    Private Property AssemblyDocument As AssemblyDocument
        Get
            AssemblyDocument = m_AssemblyDocument
        End Get
        Set(ByVal value As AssemblyDocument)
            m_AssemblyDocument = value
        End Set
    End Property

    Private Property IsAssembly As Boolean
        Get
            IsAssembly = m_IsAssembly
        End Get
        Set(ByVal value As Boolean)
            m_IsAssembly = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this also sets IsAssembly from the document type; for a part, AssemblyDocument keeps
    ''' whatever it held before.
    ''' </summary>
    Private Property ActiveDoc As Document
        Get
            ActiveDoc = m_ActiveDoc
        End Get
        Set(ByVal value As Document)
            m_ActiveDoc = value
            If m_ActiveDoc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                AssemblyDocument = m_ActiveDoc
                IsAssembly = True
            Else
                IsAssembly = False
                Return
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fills the form from the active document, and the order matters. The document must be set
    ''' first, because IsAssembly and every property read depend on it. The filter boxes come after
    ''' GetPartInfo(False) because they read PartInfo. Any failure is shown with the full exception
    ''' text and leaves the form partly filled.
    ''' </summary>
    Private Sub frmmProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' get the active document.
            ActiveDoc = objInvApp.ActiveDocument

            If IsAssembly = True Then
                lblName.Text = "Assembly Name:"
            Else
                lblName.Text = "Part Name:"
            End If

            ' Removes the folder and the last extension, so Bracket.ipt gives Bracket and a.b.ipt
            ' gives a.b.
            Dim PartName As String
            PartName = ActiveDoc.FullFileName
            PartName = System.IO.Path.GetFileName(PartName)
            Dim Position As Integer
            Position = PartName.LastIndexOf(".")
            PartName = PartName.Substring(0, Position)

            lblPartName.Text = PartName
            lblPartDesc.Text = ActiveDoc.PropertySets.Item("Design Tracking Properties").Item("Description").Value
            txtMatCode.Text = ActiveDoc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value
            m_OriginalMatCode = txtMatCode.Text
            ' Loading the stored code raises TextChanged, so the buttons are set after it.
            btnCancel.Enabled = False
            btnClose.Enabled = True

            ' The grid is bound through a BindingSource so btnUpdate can later bind a filtered
            ' copy the same way.
            Dim bndSource As New BindingSource

            bndSource.DataSource = MatCodesTbl
            gvMatCodes.DataSource = bndSource
            ' Thickness is shown with four decimals, matching the four-decimal strings in the
            ' thickness filter box.
            gvMatCodes.Columns("Thickness").DefaultCellStyle.Format = "N4"

            ReadSCIMSettings()

            GetPartInfo(False)
            GridFilters()
            MaterialFilters()
            CodeFilters()
            ThicknessFilters()

            btnClose.Text = "Close"
            btnClose.Select()
            Focus()


        Catch ex As Exception
            MsgBox("mProperties: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the row headers and the MaterialID column, so it has to run after the grid is bound.
    ''' </summary>
    Private Sub GridFilters()
        gvMatCodes.RowHeadersVisible = False
        gvMatCodes.Columns("MaterialID").Visible = False

    End Sub

    ''' <summary>
    ''' Lists each distinct non-blank material from PartInfo, trimmed, after a leading All entry, in
    ''' the order they are first met.
    ''' </summary>
    Private Sub MaterialFilters()
        Dim colMaterials As New Collection
        Dim strMaterial As String

        For Each partD As PartData In PartInfo
            strMaterial = partD.Material
            strMaterial = strMaterial.Trim
            If strMaterial <> "" Then
                ' The material string is both the key and the item, so Contains turns away
                ' repeats.
                If colMaterials.Contains(strMaterial) = False Then
                    colMaterials.Add(strMaterial, strMaterial)
                End If
            End If
        Next

        cboMaterial.Items.Add("All")

        For Each strMaterial In colMaterials
            cboMaterial.Items.Add(strMaterial)
        Next


        cboMaterial.SelectedValue = "All"
        cboMaterial.SelectedText = "All"
    End Sub

    Private Sub CodeFilters()
        Dim colCodes As New Collection
        Dim strCode As String

        For Each partD As PartData In PartInfo
            strCode = partD.Stock
            strCode = strCode.Trim
            If strCode <> "" Then
                If colCodes.Contains(strCode) = False Then
                    colCodes.Add(strCode, strCode)
                End If
            End If
        Next

        cboCode.Items.Add("All")

        For Each strCode In colCodes
            cboCode.Items.Add(strCode)
        Next

        cboCode.SelectedValue = "All"
        cboCode.SelectedText = "All"
    End Sub

    ''' <summary>
    ''' Builds the thickness choices the same way as MaterialFilters, but keyed on the value
    ''' formatted to four decimals.
    ''' </summary>
    Private Sub ThicknessFilters()
        Dim colThickness As New Collection
        Dim thickness As Double
        Dim strThick As String


        For Each partD As PartData In PartInfo
            thickness = partD.Thickness

            ' Thicknesses of 0.0001 or less are left out, so they add no choice.
            If thickness > 0.0001 Then
                ' Formatting before the duplicate check merges values that agree to four decimals:
                ' 0.12500 and 0.124996 both give 0.1250. Digit grouping and the leading zero
                ' follow the regional defaults.
                strThick = FormatNumber(thickness, 4, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                If colThickness.Contains(strThick) = False Then
                    colThickness.Add(strThick, strThick)
                End If
            End If

        Next

        cboThickness.Items.Add("All")

        For Each strThick In colThickness
            cboThickness.Items.Add(strThick)
        Next

        cboThickness.SelectedValue = "All"
        cboThickness.SelectedText = "All"
    End Sub

    ''' <summary>
    ''' Writes the text box code, upper-cased, as the Stock Number of the part, or of the assembly's
    ''' part occurrences that pass the filters, and fills a blank Comments property with the part
    ''' thickness. In an assembly each part gets two separate transactions, one per property. A lone
    ''' part gets one transaction around both edits, so a failure there undoes both.
    ''' </summary>
    Private Sub ApplyChanges()
        ' Runs before any PartInfo lookup below, so those lookups see whatever GetPartInfo(True)
        ' leaves in it.
        GetPartInfo(True)
        Dim strMatCode As String = txtMatCode.Text.ToUpper
        Dim doc As Document
        Dim strPartName As String
        Dim Position As Integer
        Dim partD As PartData
        Dim strMatThickness As String
        Dim strComments As String

        If IsAssembly = True Then
            Dim oCompDef As ComponentDefinition
            Dim oCompOcc As ComponentOccurrence
            Dim MatFilter, ThkFilter As String
            Dim strMaterial As String
            Dim dblThickness As Double
            Dim IsChanged As Boolean
            Dim dMatCode As String
            oCompDef = ActiveDoc.ComponentDefinition

            ' The material filter is compared upper-cased with the part's upper-cased material;
            ' the code filter box is not used here.
            MatFilter = cboMaterial.Text.ToUpper
            ThkFilter = cboThickness.Text.ToUpper
            ' As in Update, thickness text that is not a number, blank included, means all.
            If Not IsNumeric(ThkFilter) Then ThkFilter = "ALL"
            For Each oCompOcc In oCompDef.Occurrences

                ' Occurrences with no descriptor or a missing file are skipped before anything is
                ' read from them.
                If IsNothing(oCompOcc.ReferencedDocumentDescriptor) = True Then GoTo NextOccurrence

                If oCompOcc.ReferencedDocumentDescriptor.ReferenceMissing = True Then GoTo NextOccurrence

                ' Only occurrences without children are edited here; those with children go to
                ' processAllSubOcc if they are assemblies.
                If oCompOcc.SubOccurrences.Count = 0 Then

                    If oCompOcc.DefinitionDocumentType = DocumentTypeEnum.kPartDocumentObject Then

                        ' Part occurrences whose area is 0.00001 or less are passed over and keep
                        ' their properties.
                        If oCompOcc.MassProperties.Area > 0.00001 Then

                            doc = CType(oCompOcc.Definition, PartComponentDefinition).Document

                            strPartName = doc.FullDocumentName
                            strPartName = System.IO.Path.GetFileName(strPartName)
                            Position = strPartName.LastIndexOf(".")
                            strPartName = strPartName.Substring(0, Position)

                            ' PartInfo is looked up by the file name without its extension. If
                            ' there is no entry, partD is Nothing and the code is written without
                            ' checking the filters.
                            partD = PartInfo(strPartName)

                            IsChanged = False

                            If Not IsNothing(partD) Then
                                strMaterial = partD.Material.ToUpper

                                dblThickness = partD.Thickness

                                dMatCode = doc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value

                                ' A write is considered when the document's code differs from the
                                ' PartInfo stock, when the new code differs from it, or when both
                                ' are blank. Example: document A1, PartInfo A1 and new A1 give no
                                ' write; a new code of B2 makes the second test true.
                                If dMatCode.Trim.ToUpper <> partD.Stock.Trim.ToUpper Or strMatCode.Trim.ToUpper <> partD.Stock.Trim.ToUpper Or (dMatCode.Trim = "" And partD.Stock.Trim = "") Then

                                    ' The four branches cover each mix of All and a set value.
                                    ' Thickness must match within 0.00001, and ThkFilter, a
                                    ' string, is converted to a number for the subtraction.
                                    If MatFilter = "ALL" And ThkFilter = "ALL" Then
                                        IsChanged = True
                                    ElseIf MatFilter = "ALL" And IsNumeric(ThkFilter) = True Then
                                        If Math.Abs(dblThickness - ThkFilter) < 0.00001 Then
                                            IsChanged = True
                                        End If
                                    ElseIf MatFilter <> "ALL" And ThkFilter = "ALL" Then
                                        If MatFilter = strMaterial Then
                                            IsChanged = True
                                        End If
                                    Else
                                        If MatFilter = strMaterial And Math.Abs(dblThickness - ThkFilter) < 0.00001 Then
                                            IsChanged = True
                                        End If
                                    End If

                                End If
                            Else
                                IsChanged = True
                            End If


                            If IsChanged = True Then

                                Try

                                    ' Each edit runs inside a transaction so it is undone in one
                                    ' step; on error the catch aborts it and the comments edit
                                    ' below still runs.
                                    trans = objInvApp.TransactionManager.StartTransaction(doc, "mProperties Edit")
                                    doc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value = strMatCode
                                    trans.End()

                                Catch ex As Exception
                                    MsgBox("mProperties Assembly Edit: " & ex.ToString)
                                    If Not trans Is Nothing Then trans.Abort()
                                End Try

                            End If

                            ' Comments is written back trimmed. Only when it was blank does it
                            ' become Part Thickness followed by the four-decimal thickness; for
                            ' example, 0.25 gives Part Thickness = 0.2500.
                            If Not IsNothing(partD) Then
                                Try
                                    trans = objInvApp.TransactionManager.StartTransaction(doc, "mProperties Edit")

                                    strMatThickness = FormatNumber(partD.Thickness, 4, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                                    strComments = doc.PropertySets.Item("Inventor Summary Information").Item("Comments").Value
                                    strComments = strComments.Trim
                                    If strComments = "" Then strComments = "Part Thickness = " & strMatThickness

                                    doc.PropertySets.Item("Inventor Summary Information").Item("Comments").Value = strComments

                                    trans.End()

                                Catch ex As Exception
                                    MsgBox("mProperties Assembly Edit: " & ex.ToString)
                                    If Not trans Is Nothing Then trans.Abort()
                                End Try
                            End If
                        End If


                    End If
                Else


                    ' Sub-assemblies are handed on with the same code and filters; part
                    ' occurrences that have children are left alone.
                    If oCompOcc.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then

                        processAllSubOcc(oCompOcc, strMatCode, MatFilter, ThkFilter)

                    End If
                End If
NextOccurrence:
            Next

        Else
            ' For a lone part no filters apply; only the difference test decides whether the code
            ' is written.
            Try
                strPartName = ActiveDoc.FullDocumentName
                strPartName = System.IO.Path.GetFileName(strPartName)
                Position = strPartName.LastIndexOf(".")
                strPartName = strPartName.Substring(0, Position)

                partD = PartInfo(strPartName)

                ' One transaction covers both the stock number and the Comments edit, and the
                ' catch aborts it as a whole.
                trans = objInvApp.TransactionManager.StartTransaction(ActiveDoc, "mProperties Edit")

                Dim dMatCode As String
                Dim IsChanged As Boolean

                IsChanged = False

                If IsNothing(partD) = False Then
                    dMatCode = ActiveDoc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value
                    If dMatCode.Trim.ToUpper <> partD.Stock.Trim.ToUpper Or strMatCode.Trim.ToUpper <> partD.Stock.Trim.ToUpper Or (dMatCode.Trim = "" And partD.Stock.Trim = "") Then IsChanged = True
                Else
                    IsChanged = True
                End If

                If IsChanged Then ActiveDoc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value = strMatCode

                If Not IsNothing(partD) Then
                    strMatThickness = FormatNumber(partD.Thickness, 4, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                    strComments = ActiveDoc.PropertySets.Item("Inventor Summary Information").Item("Comments").Value
                    strComments = strComments.Trim
                    If strComments = "" Then strComments = "Part Thickness = " & strMatThickness

                    ActiveDoc.PropertySets.Item("Inventor Summary Information").Item("Comments").Value = strComments

                End If

                trans.End()

            Catch ex As Exception
                MsgBox("mProperties Part Edit: " & ex.ToString)
                If Not trans Is Nothing Then trans.Abort()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Applies the same tests and edits as the assembly branch of ApplyChanges to the children of
    ''' one sub-assembly occurrence, with newMatCode already upper-cased by the caller. Only
    ''' children that have no children of their own are edited; deeper levels are not visited.
    ''' </summary>
    Private Sub processAllSubOcc(oCompOcc As Inventor.ComponentOccurrence, newMatCode As String, MatFilter As String, ThkFilter As String)

        Dim oSubOcc As Inventor.ComponentOccurrence
        Dim strMaterial As String
        Dim dblThickness As Double
        Dim IsChanged As Boolean
        Dim dMatCode As String
        Dim strPartName As String
        Dim Position As Integer
        Dim partD As PartData
        Dim doc As Document
        Dim strMatThickness As String
        Dim strComments As String

        For Each oSubOcc In oCompOcc.SubOccurrences
            If IsNothing(oSubOcc.ReferencedDocumentDescriptor) = True Then GoTo NextSubOccurrence
            If oSubOcc.ReferencedDocumentDescriptor.ReferenceMissing = True Then GoTo NextSubOccurrence

            If oSubOcc.SubOccurrences.Count = 0 Then
                If oSubOcc.DefinitionDocumentType = DocumentTypeEnum.kPartDocumentObject Then

                    If oSubOcc.MassProperties.Area > 0.00001 Then
                        doc = CType(oSubOcc.Definition, PartComponentDefinition).Document

                        strPartName = doc.FullDocumentName
                        strPartName = System.IO.Path.GetFileName(strPartName)
                        Position = strPartName.LastIndexOf(".")
                        strPartName = strPartName.Substring(0, Position)

                        partD = PartInfo(strPartName)

                        IsChanged = False

                        ' A part absent from PartInfo gets the new code whatever the filters say,
                        ' as in ApplyChanges.
                        If Not IsNothing(partD) Then
                            strMaterial = partD.Material.ToUpper

                            dblThickness = partD.Thickness

                            dMatCode = doc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value

                            If dMatCode.Trim.ToUpper <> partD.Stock.Trim.ToUpper Or newMatCode.Trim.ToUpper <> partD.Stock.Trim.ToUpper Or (dMatCode.Trim = "" And partD.Stock.Trim = "") Then

                                If MatFilter = "ALL" And ThkFilter = "ALL" Then
                                    IsChanged = True
                                ElseIf MatFilter = "ALL" And IsNumeric(ThkFilter) = True Then
                                    If Math.Abs(dblThickness - ThkFilter) < 0.00001 Then
                                        IsChanged = True
                                    End If
                                ElseIf MatFilter <> "ALL" And ThkFilter = "ALL" Then
                                    If MatFilter = strMaterial Then
                                        IsChanged = True
                                    End If
                                Else
                                    If MatFilter = strMaterial And Math.Abs(dblThickness - ThkFilter) < 0.00001 Then
                                        IsChanged = True
                                    End If
                                End If

                            End If
                        Else
                            IsChanged = True
                        End If


                        ' The stock number and the comments are committed in separate
                        ' transactions, so one can succeed while the other is aborted.
                        If IsChanged Then
                            Try

                                trans = objInvApp.TransactionManager.StartTransaction(doc, "mProperties Edit")
                                doc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value = newMatCode

                                trans.End()
                            Catch ex As Exception
                                MsgBox("mProperties Sub-Assembly Edit: " & ex.ToString)
                                If Not trans Is Nothing Then trans.Abort()
                            End Try
                        End If

                        If Not IsNothing(partD) Then
                            Try
                                trans = objInvApp.TransactionManager.StartTransaction(doc, "mProperties Edit")

                                strMatThickness = FormatNumber(partD.Thickness, 4, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                                strComments = doc.PropertySets.Item("Inventor Summary Information").Item("Comments").Value
                                strComments = strComments.Trim
                                If strComments = "" Then strComments = "Part Thickness = " & strMatThickness

                                doc.PropertySets.Item("Inventor Summary Information").Item("Comments").Value = strComments

                                trans.End()

                            Catch ex As Exception
                                MsgBox("mProperties Assembly Edit: " & ex.ToString)
                                If Not trans Is Nothing Then trans.Abort()
                            End Try
                        End If
                    End If
                End If


            End If

NextSubOccurrence:
        Next

    End Sub

    ''' <summary>
    ''' Sets the Cancel result and puts back the stock number read at load; the document itself is
    ''' not touched here.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        txtMatCode.Text = m_OriginalMatCode
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' After applying, the buttons return to their load state, so Close works again until the text
    ''' changes.
    ''' </summary>
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ApplyChanges()
        btnApply.Enabled = False
        btnCancel.Enabled = False
        btnClose.Enabled = True
    End Sub

    Private Sub gvMatCodes_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gvMatCodes.CellDoubleClick

        ' Row index -1 is the column header, so double-clicks on the header are ignored. The third
        ' cell is copied, which raises TextChanged and enables Apply.
        If e.RowIndex > -1 Then
            txtMatCode.Text = gvMatCodes.Rows(e.RowIndex).Cells(2).Value
        End If
    End Sub

    ''' <summary>
    ''' Any change to the code, whether typed or set by code, blocks Close until Apply or Cancel is
    ''' pressed.
    ''' </summary>
    Private Sub txtMatCode_TextChanged(sender As Object, e As EventArgs) Handles txtMatCode.TextChanged
        btnCancel.Enabled = True
        btnApply.Enabled = True
        btnClose.Enabled = False
    End Sub

    ''' <summary>
    ''' Rebinds the grid to the MatCodesTbl rows whose description and code start with the material
    ''' and code filters, ignoring case after trimming, and whose thickness is within 0.00001 of the
    ''' chosen value. All, or a thickness that is not a number, lets every value of that column
    ''' through.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim MatFilter As String
        Dim CodeFilter As String
        Dim ThkFilter As String
        Dim dblThickness As Double


        MatFilter = cboMaterial.Text
        MatFilter = MatFilter.Trim.ToUpper
        CodeFilter = cboCode.Text
        CodeFilter = CodeFilter.Trim.ToUpper
        ThkFilter = cboThickness.Text
        ThkFilter = ThkFilter.Trim.ToUpper

        If IsNumeric(ThkFilter) Then
            dblThickness = ThkFilter
        Else
            ThkFilter = "ALL"
        End If


        ' With nothing to filter, the full table is rebound instead of copied.
        If MatFilter = "ALL" And CodeFilter = "ALL" And ThkFilter = "ALL" Then

            Dim bndSource As New BindingSource

            bndSource.DataSource = MatCodesTbl
            gvMatCodes.DataSource = bndSource
            gvMatCodes.Refresh()

        Else

            Dim filteredDt As New DataTable
            Dim dataR As DataRow
            Dim i As Integer
            Dim strCode As String
            Dim strMat As String
            Dim dblThick As Double

            i = 0

            ' The copy starts with every row, in the same order as MatCodesTbl, and rows are
            ' removed as the original is walked.
            filteredDt = MatCodesTbl.Copy

            For Each origDR As DataRow In MatCodesTbl.Rows

                ' i tracks where the current original row sits in the shrinking copy. After a
                ' removal it is decremented, so the increment below leaves it on the next row.
                ' Example: rows A, B and C with B rejected: A at 0 is kept and i becomes 1; B is
                ' removed and i goes to 0 and back to 1; C is now at index 1.
                dataR = filteredDt.Rows(i)

                strMat = origDR("MatDesc")
                strMat = strMat.Trim.ToUpper
                strCode = origDR("MatCode")
                strCode = strCode.Trim.ToUpper
                dblThick = origDR("Thickness")

                ' StartsWith makes these prefix matches, so a material filter of ST keeps a row
                ' described as STEEL.
                If MatFilter = "ALL" Or strMat.StartsWith(MatFilter) Then
                    If CodeFilter = "ALL" Or strCode.StartsWith(CodeFilter) Then
                        If ThkFilter <> "ALL" Then
                            If IsNumeric(ThkFilter) Then
                                If Math.Abs(dblThick - dblThickness) >= 0.00001 Then
                                    filteredDt.Rows.Remove(dataR)
                                    i = i - 1
                                End If
                            Else
                                filteredDt.Rows.Remove(dataR)
                                i = i - 1
                            End If
                        End If
                    Else
                        filteredDt.Rows.Remove(dataR)
                        i = i - 1
                    End If
                Else
                    filteredDt.Rows.Remove(dataR)
                    i = i - 1
                End If
                i = i + 1

            Next

            Dim bndSource As New BindingSource

            bndSource.DataSource = filteredDt
            gvMatCodes.DataSource = bndSource
            gvMatCodes.Refresh()

        End If

    End Sub
End Class
